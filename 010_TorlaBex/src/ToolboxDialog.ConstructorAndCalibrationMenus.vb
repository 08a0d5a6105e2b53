' Partial toolbox form whose menu items and controls mostly forward to the main TorlaBex form and
' then refresh the toolbox's own view. A timer polls the cursor to fade the toolbox in see-through
' mode, and it hides the toolbox while TorlaBex is minimized. The see-through and startup
' checkboxes write straight to My.Settings. The custom output and custom split dialogs resize or
' split TorlaBex, then move the toolbox, refresh the mesh list and rebuild the title. The
' calibration combo sets a mode string on TorlaBex and enables the lens controls only for the lens
' modes.
Imports System
Imports System.Drawing
Imports System.IO
Imports System.Management
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices


Partial Public Class ToolboxDialog
    Inherits System.Windows.Forms.Form

    Friend WithEvents ColorDialog1 As New cColorDialog
    Public MuteValueChangedEvents As Boolean = False
    Private m_lastloadedfiles As New FileList(10)
    ''' <summary>
    ''' Read by UpdateMeText, which puts this name without its extension at the end of the title; an
    ''' empty name leaves the title ending in " - ".
    ''' </summary>
    Private m_lastSelectedFileName As String = ""

    Public transcol As Color = Color.Black 'The transparent color

    Public MuteUpdateMeshIndexChangedUndo As Boolean = False

    Private inputblock As Boolean = False

    Public AddMarkerMode As Boolean = False
    Private m_SwitchMarker As Boolean = False

    Public MuteUpdateCamIndexChangedUndo As Boolean = False

    Private m_CamListIsRefreshing As Boolean = False
    ''' <summary>
    ''' Both dialogs are created once with the form and reused; ShowCalResultOverlay refills the
    ''' same overlay each time, and the menu item shows the same mesh dialog instance.
    ''' </summary>
    Private DlgLensCorrection As New LensDistortionOverlay
    Private ndlgLensCalMesh As New CreateLensCalibrationMesh

    ''' <summary>
    ''' Needs at least four markers in TorlaBex.MarkerCol, read from index 1 to 4; with fewer, the
    ''' lookups fail. Both arrays list the markers in the same order, so entry i of each refers to
    ''' the same marker.
    ''' </summary>
    Private Sub ExecuteMarkerReMapping()
        Dim InitListSource(0 To 3) As PointF

        'do this only when we have 4 markers
        InitListSource(0) = New PointF(CType(TorlaBex.MarkerCol(1), MarkerItem).InitialScreenPoint.X, CType(TorlaBex.MarkerCol(1), MarkerItem).InitialScreenPoint.Y)
        InitListSource(1) = New PointF(CType(TorlaBex.MarkerCol(2), MarkerItem).InitialScreenPoint.X, CType(TorlaBex.MarkerCol(2), MarkerItem).InitialScreenPoint.Y)
        InitListSource(2) = New PointF(CType(TorlaBex.MarkerCol(3), MarkerItem).InitialScreenPoint.X, CType(TorlaBex.MarkerCol(3), MarkerItem).InitialScreenPoint.Y)
        InitListSource(3) = New PointF(CType(TorlaBex.MarkerCol(4), MarkerItem).InitialScreenPoint.X, CType(TorlaBex.MarkerCol(4), MarkerItem).InitialScreenPoint.Y)

        ' Current screen positions, paired by index with the initial positions above, are handed
        ' to the perspective transformation of all meshes.
        Dim ListSource(0 To 3) As PointF
        ListSource(0) = New PointF(CType(TorlaBex.MarkerCol(1), MarkerItem).ScreenPoint.X, CType(TorlaBex.MarkerCol(1), MarkerItem).ScreenPoint.Y)
        ListSource(1) = New PointF(CType(TorlaBex.MarkerCol(2), MarkerItem).ScreenPoint.X, CType(TorlaBex.MarkerCol(2), MarkerItem).ScreenPoint.Y)
        ListSource(2) = New PointF(CType(TorlaBex.MarkerCol(3), MarkerItem).ScreenPoint.X, CType(TorlaBex.MarkerCol(3), MarkerItem).ScreenPoint.Y)
        ListSource(3) = New PointF(CType(TorlaBex.MarkerCol(4), MarkerItem).ScreenPoint.X, CType(TorlaBex.MarkerCol(4), MarkerItem).ScreenPoint.Y)
        TorlaBex.DoPerspectiveTransformationOfAllMeshes(InitListSource, ListSource)

    End Sub

    ''' <summary>
    ''' In see-through mode, opacity is 1 only while the cursor is strictly inside the form's bounds
    ''' and 0.5 otherwise. For a form at X=100 with width 300, the cursor at X=100 or X=400 counts
    ''' as outside. With the mode off, opacity is forced back to 1.
    ''' </summary>
    Private Sub tMouseCheck_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tMouseCheck.Tick
        If ToolboxSeeThruModeToolStripMenuItem.Checked Then
            If System.Windows.Forms.Cursor.Position.X > Me.Location.X And System.Windows.Forms.Cursor.Position.X < Me.Location.X + Me.Width Then
                If System.Windows.Forms.Cursor.Position.Y > Me.Location.Y And System.Windows.Forms.Cursor.Position.Y < Me.Location.Y + Me.Height Then
                    If Me.Opacity <> 1 Then Me.Opacity = 1
                Else
                    Me.Opacity = 0.5
                End If
            Else
                Me.Opacity = 0.5
            End If
        Else
            If Me.Opacity <> 1 Then Me.Opacity = 1
        End If
        ' Runs on every tick, so the toolbox is hidden again while TorlaBex stays minimized;
        ' nothing here shows it again.
        If TorlaBex.WindowState = FormWindowState.Minimized Then
            Me.Hide()
        End If
    End Sub

    Private Sub ShowStartupModeToolStripMenuItem_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowStartupModeToolStripMenuItem.CheckedChanged
        ' The setting is written on every toggle, so it holds even if the app closes without
        ' another save step.
        My.Settings.ShowStartupModeSelection = ShowStartupModeToolStripMenuItem.Checked
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' CenterToParent is Protected on Form, so this public wrapper lets other classes center the
    ''' toolbox.
    ''' </summary>
    Public Sub CenterToParentExt()
        Me.CenterToParent()
    End Sub

    ''' <summary>
    ''' CloseMainWindow only posts a close request to every other running instance of this program
    ''' that has a main window. Nothing waits for them to close before ExitWarper runs.
    ''' </summary>
    Private Sub ExitAll()
        Dim currentProcess As Integer = System.Diagnostics.Process.GetCurrentProcess.Id
        Dim currentName As String = System.Diagnostics.Process.GetCurrentProcess.ProcessName
        For Each proc As System.Diagnostics.Process In System.Diagnostics.Process.GetProcesses()
            ' Matching is by process name, and the own Id is excluded, so this instance ends only
            ' through ExitWarper.
            If proc.Id <> currentProcess AndAlso proc.ProcessName = currentName Then
                proc.CloseMainWindow()
            End If
        Next
        ExitWarper()
    End Sub

    Private Sub ToolboxSeeThruModeToolStripMenuItem_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolboxSeeThruModeToolStripMenuItem.CheckedChanged
        My.Settings.SemiTransparentMode = ToolboxSeeThruModeToolStripMenuItem.Checked
    End Sub

    ''' <summary>
    ''' Builds a title of the form "AppCount | PB Warp 2D|3D - Toolbox - LocalIpString -
    ''' WidthxHeight - name". For example, AppCount 1, 2D and 1920x1080 with file "show.xml" give "1
    ''' | PB Warp 2D - Toolbox - &lt;ip&gt; - 1920x1080 - show".
    ''' </summary>
    Public Sub UpdateMeText()
        Dim fn As String = ""
        ' GetFileNameWithoutExtension can throw on a malformed path; the title then falls back to
        ' no file name instead of failing.
        Try
            fn = System.IO.Path.GetFileNameWithoutExtension(m_lastSelectedFileName)
        Catch ex As Exception
            fn = ""
        End Try

        If TorlaBex.isWarp3D Then
            Me.Text = TorlaBex.AppCount & " | " & "PB Warp 3D - Toolbox - " & TorlaBex.LocalIpString & " - " & TorlaBex.WarpWidth & "x" & TorlaBex.WarpHeight & " - " & fn
        Else
            Me.Text = TorlaBex.AppCount & " | " & "PB Warp 2D - Toolbox - " & TorlaBex.LocalIpString & " - " & TorlaBex.WarpWidth & "x" & TorlaBex.WarpHeight & " - " & fn
        End If
    End Sub

    ''' <summary>
    ''' Recalibration runs first so that ReprojectionError, bmpLens and bmpVP3d are current before
    ''' they are copied. The overlay is placed exactly over TorlaBex, and the toolbox hides. An
    ''' error of 0.41237 is shown as "0.412 (Pixel)".
    ''' </summary>
    Public Sub ShowCalResultOverlay()
        TorlaBex.ExecuteRecalibration(False, True)
        DlgLensCorrection.lblPrecision.Text = TorlaBex.ReprojectionError.ToString("0.000") & " (Pixel)"
        DlgLensCorrection.bmpLens = TorlaBex.bmpLens
        DlgLensCorrection.bmpVP3D = TorlaBex.bmpVP3d
        DlgLensCorrection.Location = TorlaBex.Location
        DlgLensCorrection.Size = TorlaBex.Size
        DlgLensCorrection.Show()
        DlgLensCorrection.BringToFront()
        Me.Hide()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLensCorrection.Click
        ShowCalResultOverlay()
    End Sub

    Private Sub SaveScreenshotToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveScreenshotToolStripMenuItem.Click
        ' sfile is TorlaBex's shared save dialog, so its filter and file name are reset on each
        ' use. CurrentSavePath is updated before the PNG is stored.
        TorlaBex.sfile.Filter = "Png Files(*.png)|*.png"
        TorlaBex.sfile.FileName = ""
        If TorlaBex.sfile.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            TorlaBex.CurrentSavePath = TorlaBex.sfile.FileName.ToString
            TorlaBex.StoreMeshPNG(TorlaBex.sfile.FileName.ToString)
        End If
    End Sub

    Private Sub cmbAltShiftSel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAltShiftSel.SelectedIndexChanged
        TorlaBex.SetVerticalSelectionMode(cmbAltShiftSel.Text)
    End Sub

    Private Sub FlipMeshXToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlipMeshXToolStripMenuItem.Click
        TorlaBex.FlipMeshX()
        ' Invalidate repaints the flipped mesh, and changesmade marks the project as modified.
        TorlaBex.Invalidate()
        TorlaBex.changesmade = True
    End Sub

    Private Sub FlipMeshYToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlipMeshYToolStripMenuItem.Click
        TorlaBex.FlipMeshY()
        TorlaBex.Invalidate()
        TorlaBex.changesmade = True
    End Sub

    Private Sub CustomOutputToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CustomOutputToolStripMenuItem.Click
        Dim customSizeDialog As New WarperCustomSize
        If customSizeDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The numeric-box Decimals are converted to Integer for the offset and size passed to
            ' TorlaBex.
            TorlaBex.MeToCustomResolution(True, New Point(CType(customSizeDialog.numX.Value, Integer), CType(customSizeDialog.numY.Value, Integer)), New Size(CType(customSizeDialog.numWidth.Value, Integer), CType(customSizeDialog.numHeight.Value, Integer)), True)
            ' After the resize, the toolbox sits 100 px right of TorlaBex's left edge at screen
            ' Y=100. The mesh list and the title, which shows WarpWidth x WarpHeight, are
            ' refreshed because the output changed.
            Me.Location = New Point(TorlaBex.Location.X + 100, 100)
            RefreshMeshList()
            UpdateMeText()
        End If
    End Sub

    Private Sub CustomSplitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CustomSplitToolStripMenuItem.Click
        Dim customSplitDialog As New WarperCustomSplit
        If customSplitDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Passes the split count, the selected part and the mosaic flag from the dialog, then
            ' repositions and refreshes as the custom output item does.
            TorlaBex.MeToCustomSplit(True, CType(customSplitDialog.numSplit.Value, Integer), CType(customSplitDialog.numPart.Value, Integer), customSplitDialog.cbxMosaic.Checked)
            Me.Location = New Point(TorlaBex.Location.X + 100, 100)
            RefreshMeshList()
            UpdateMeText()
        End If
    End Sub

    Private Sub btnCameraTexture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCameraTexture.Click
        TorlaBex.UpdateTextureFromViewport()
    End Sub

    ''' <summary>
    ''' Uses Click rather than CheckedChanged, so setting Checked in code does not change FlagMode;
    ''' it toggles between the two values below.
    ''' </summary>
    Private Sub cbx3dPLFlags_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbx3dPLFlags.Click
        If cbx3dPLFlags.Checked Then
            TorlaBex.FlagMode = 3
        Else
            TorlaBex.FlagMode = 235
        End If
    End Sub

    Private Sub cmbCalMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCalMode.SelectedIndexChanged
        ' Maps the combo text to the TorlaBex mode strings. The lens button and flags checkbox are
        ' enabled only for the three lens modes. Unknown text leaves CalibrationMode unchanged,
        ' disables the lens button and leaves the checkbox as it was.
        Select Case cmbCalMode.Text
            Case "2D"
                TorlaBex.CalibrationMode = "2d"
                btnLensCorrection.Enabled = False
                cbx3dPLFlags.Enabled = False
                btnLensCorrection.Enabled = False
            Case "3D Pose"
                TorlaBex.CalibrationMode = "3d"
                btnLensCorrection.Enabled = False
                cbx3dPLFlags.Enabled = False
                btnLensCorrection.Enabled = False
            Case "3D Lens Camera"
                TorlaBex.CalibrationMode = "3dPL"
                btnLensCorrection.Enabled = True
                cbx3dPLFlags.Enabled = True
                btnLensCorrection.Enabled = True
            Case "3D Lens Mesh"
                TorlaBex.CalibrationMode = "3dPLO"
                btnLensCorrection.Enabled = True
                cbx3dPLFlags.Enabled = True
                btnLensCorrection.Enabled = True
            Case "3D Lens Mesh Only"
                TorlaBex.CalibrationMode = "3dPLL"
                btnLensCorrection.Enabled = True
                cbx3dPLFlags.Enabled = True
                btnLensCorrection.Enabled = True
            Case Else
                btnLensCorrection.Enabled = False
        End Select
    End Sub

    Private Sub CreateLensCalibrationMeshToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreateLensCalibrationMeshToolStripMenuItem.Click
        ndlgLensCalMesh.Show()
    End Sub

End Class
