' Switches the editor between its pointer input modes and shows the active mode on two parallel
' sets of menu items. Each mode method first stores an Inputmodes value in InputMode, then paints
' its own item RoyalBlue in both sets and resets the others. The set whose names end in 1 is reset
' to Black, and the plain set is reset to the system Control color. Choosing a node in the
' fixtures tree stores that node's name and enters add mode, so the next placement uses that
' fixture. When the pointer leaves the grid, the cursor goes back to the default.
Imports System.Resources
Imports System.Math
Imports System.IO.Ports
Imports System.Drawing
Imports System.Drawing.Imaging

Imports BitmapProcessing.Imaging
Imports Sellaza.Xml

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets the select state, which is also the state this file's patterns reset away from. Keeping
    ''' InputMode and the highlight in one method means the highlighted menu item matches the mode
    ''' set here.
    ''' </summary>
    Private Sub SelectMode()
        InputMode = Inputmodes.selectItem
        ' The items ending in 1 sit on a black background, so the inactive ones go back to Black.
        ' Only the active one stands out in RoyalBlue.
        SelectFixtureToolStripMenuItem1.BackColor = System.Drawing.Color.RoyalBlue
        AddFixtureToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        MoveToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        RotateToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        ScaleToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        DragToolStripMenuItem1.BackColor = System.Drawing.Color.Black

        SelectFixtureToolStripMenuItem.BackColor = System.Drawing.Color.RoyalBlue
        ' The plain menu set returns inactive items to the system Control color rather than a
        ' fixed colour, so they follow the desktop theme.
        AddFixtureToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        MoveToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        RotateToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        ScaleToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        DragToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        ' QuickPatch has no twin in the set ending in 1. Every method here that repaints the menus
        ' clears it in the plain set, so a QuickPatch highlight set elsewhere does not stay lit
        ' after a mode change.
        QuickPatchToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)

    End Sub
    ''' <summary>
    ''' Enters add mode. This is also reached from a fixtures tree selection, after the chosen
    ''' fixture name has been stored.
    ''' </summary>
    Private Sub AddMode()
        InputMode = Inputmodes.addItem
        SelectFixtureToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        AddFixtureToolStripMenuItem1.BackColor = System.Drawing.Color.RoyalBlue
        MoveToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        RotateToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        ScaleToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        DragToolStripMenuItem1.BackColor = System.Drawing.Color.Black

        SelectFixtureToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        AddFixtureToolStripMenuItem.BackColor = System.Drawing.Color.RoyalBlue
        MoveToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        RotateToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        ScaleToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        DragToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        QuickPatchToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)

    End Sub
    ''' <summary>
    ''' Enters move mode with the same pattern: the move item is RoyalBlue in both sets and every
    ''' other item is reset.
    ''' </summary>
    Private Sub MoveMode()
        InputMode = Inputmodes.moveItem
        SelectFixtureToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        AddFixtureToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        MoveToolStripMenuItem1.BackColor = System.Drawing.Color.RoyalBlue
        RotateToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        ScaleToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        DragToolStripMenuItem1.BackColor = System.Drawing.Color.Black

        SelectFixtureToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        AddFixtureToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        MoveToolStripMenuItem.BackColor = System.Drawing.Color.RoyalBlue
        RotateToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        ScaleToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        DragToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        QuickPatchToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)

    End Sub
    ''' <summary>
    ''' Assigns Inputmodes.rotateGroup, the same value RotateGroupMode assigns. The two methods
    ''' differ only in that this one repaints the menus.
    ''' </summary>
    Private Sub RotateMode()
        InputMode = Inputmodes.rotateGroup
        SelectFixtureToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        AddFixtureToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        MoveToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        RotateToolStripMenuItem1.BackColor = System.Drawing.Color.RoyalBlue
        ScaleToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        DragToolStripMenuItem1.BackColor = System.Drawing.Color.Black

        SelectFixtureToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        AddFixtureToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        MoveToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        RotateToolStripMenuItem.BackColor = System.Drawing.Color.RoyalBlue
        ScaleToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        DragToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        QuickPatchToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)

    End Sub
    ''' <summary>
    ''' Changes InputMode alone and leaves every menu colour as it was. After this call, the
    ''' highlighted item is whichever one the last repainting method chose.
    ''' </summary>
    Private Sub RotateGroupMode()
        InputMode = Inputmodes.rotateGroup
    End Sub
    ''' <summary>
    ''' Enters scale mode. Its only link to the menus is the scale items shown in RoyalBlue.
    ''' </summary>
    Private Sub ScaleMode()
        InputMode = Inputmodes.scaleItem
        SelectFixtureToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        AddFixtureToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        MoveToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        RotateToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        ScaleToolStripMenuItem1.BackColor = System.Drawing.Color.RoyalBlue
        DragToolStripMenuItem1.BackColor = System.Drawing.Color.Black

        SelectFixtureToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        AddFixtureToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        MoveToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        RotateToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        ScaleToolStripMenuItem.BackColor = System.Drawing.Color.RoyalBlue
        DragToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        QuickPatchToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
    End Sub
    ''' <summary>
    ''' Enters the dragall mode, with the drag item highlighted in both menu sets.
    ''' </summary>
    Private Sub DragMode()
        InputMode = Inputmodes.dragall
        SelectFixtureToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        AddFixtureToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        MoveToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        RotateToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        ScaleToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        DragToolStripMenuItem1.BackColor = System.Drawing.Color.RoyalBlue

        SelectFixtureToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        AddFixtureToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        MoveToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        RotateToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        ScaleToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        DragToolStripMenuItem.BackColor = System.Drawing.Color.RoyalBlue
        QuickPatchToolStripMenuItem.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
    End Sub


    ''' <summary>
    ''' Turns a tree pick into a fixture choice. The order matters because AddMode does not read the
    ''' name, so the name must be stored before or after the call for the later add to use it.
    ''' </summary>
    Private Sub trvFixtures_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trvFixtures.AfterSelect
        ' Uses the node's Name (its key), not its visible Text. A node created without a key gives
        ' an empty name here.
        CreateFixtureName = e.Node.Name
        ' Re-selecting the same node still re-enters add mode, because the handler runs on every
        ' selection. Even if the user had switched to another mode, picking a fixture brings the
        ' editor back to adding.
        AddMode()

    End Sub


    ''' <summary>
    ''' Resets the pointer when it leaves the grid picture. No Handles clause is shown, so it runs
    ''' only where it is attached as a handler.
    ''' </summary>
    Private Sub pbGrid_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Sets the form's own Cursor rather than the grid's, so the default arrow applies to the
        ' whole window once the pointer is off the grid.
        Me.Cursor = Cursors.Default
    End Sub


End Class
