' Controls what the form's 3D overlay viewport, 2D marker grid and canvas background show, by
' adding or removing shared visuals according to the current edit mode and display flags. Each
' routine checks membership before adding or removing, so it can be called repeatedly and just
' brings the children collections in line with the flags. The show and hide routines set their
' flag and changesmade, which records that the display state changed; the wire routines also push
' the new state into every mesh. DeactivateSelectedMeshPoint toggles the in-use state of selected
' output grid points and forwards each change when connected.
Imports System.Runtime.InteropServices
Imports System.Management
Imports System.Windows.Interop
Imports System.Windows.Threading
Imports System.Security.AccessControl
Imports vb = Microsoft.VisualBasic
Imports Emgu.CV
Imports Emgu.CV.Structure
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices.Marshal
Imports System.Windows.Ink
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Imports Microsoft.Win32
Imports System.Xml.Serialization


Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form

#Region " Public Members "

#End Region

#Region " Public WPF Controls "

#End Region

#Region " Methods "

    ''' <summary>
    ''' Syncs the marker spheres and ID labels in VP3dOverlay with doDraw3DMarker and
    ''' doDraw3DMarkerIDs. Outside calibration every marker's visual is added. During calibration,
    ''' visuals already present are left in place, and when isDebug is set the marker at
    ''' CalibrationID is added. Clearing a flag removes that kind of visual for all markers,
    ''' whatever the mode.
    ''' </summary>
    Public Sub Update3DMarker()

        '//draw markers
        If doDraw3DMarker Then
            If emode <> editmode.Calibrate3DMarker Then
                For Each lMarker As MarkerItem In MarkerCol
                    ' The Contains check stops a visual that is already a child from being added
                    ' again, since a WPF visual can have only one parent and a second Add would
                    ' fail.
                    If Not VP3dOverlay.Children.Contains(lMarker.SphereVisual) Then
                        VP3dOverlay.Children.Add(lMarker.SphereVisual)
                    End If
                    ' Opacity is reset to fully opaque on every pass for every marker, whether or
                    ' not its sphere was just added.
                    lMarker.Opacity = 1.0
                Next
            Else
                For Each lMarker As MarkerItem In MarkerCol
                Next

                If isDebug Then
                    ' IDs above Count are skipped, so a stale CalibrationID left after markers are
                    ' deleted adds nothing instead of indexing past the end.
                    If CalibrationID <= MarkerCol.Count Then
                        If Not VP3dOverlay.Children.Contains(CType(MarkerCol.Item(CalibrationID), MarkerItem).SphereVisual) Then
                            VP3dOverlay.Children.Add(CType(MarkerCol.Item(CalibrationID), MarkerItem).SphereVisual)
                        End If
                    End If
                End If
            End If
        Else
            ' Removal runs regardless of edit mode, so turning drawing off also clears a
            ' calibration marker added in debug.
            For Each lMarker As MarkerItem In MarkerCol
                If VP3dOverlay.Children.Contains(lMarker.SphereVisual) Then
                    VP3dOverlay.Children.Remove(lMarker.SphereVisual)
                End If

            Next
        End If
        '//draw marker ids
        If doDraw3DMarkerIDs Then
            ' Same rules as for the spheres, applied to the ID labels; no opacity is set on this
            ' path.
            If emode <> editmode.Calibrate3DMarker Then
                For Each lMarker As MarkerItem In MarkerCol
                    If Not VP3dOverlay.Children.Contains(lMarker.IDVisual) Then
                        VP3dOverlay.Children.Add(lMarker.IDVisual)
                    End If
                Next
            Else
                For Each lMarker As MarkerItem In MarkerCol
                Next

                If isDebug Then
                    If CalibrationID <= MarkerCol.Count Then
                        If Not VP3dOverlay.Children.Contains(CType(MarkerCol.Item(CalibrationID), MarkerItem).IDVisual) Then
                            VP3dOverlay.Children.Add(CType(MarkerCol.Item(CalibrationID), MarkerItem).IDVisual)
                        End If
                    End If
                End If
            End If
        Else

            For Each lMarker As MarkerItem In MarkerCol
                If VP3dOverlay.Children.Contains(lMarker.IDVisual) Then
                    VP3dOverlay.Children.Remove(lMarker.IDVisual)
                End If

            Next
        End If

    End Sub

    ''' <summary>
    ''' Syncs the grid, origin, center gizmo and mesh gizmo axes with the edit mode and display
    ''' flags, and moves the mesh gizmo to the centre of the current mesh's bounds.
    ''' </summary>
    Public Sub UpdateHelper()
        Dim Thecenter As System.Windows.Media.Media3D.Point3D

        ' Calibration hides every helper unconditionally, so the flags have no effect until the
        ' mode changes and this routine runs again.
        If emode = editmode.Calibrate3DMarker Then

            If VP3dOverlay.Children.Contains(Grid) Then
                VP3dOverlay.Children.Remove(Grid)
            End If

            If VP3dOverlay.Children.Contains(Origin) Then
                VP3dOverlay.Children.Remove(Origin)
            End If

            If VP3dOverlay.Children.Contains(CenterGizmo.XAxis) Then
                VP3dOverlay.Children.Remove(CenterGizmo.XAxis)
            End If

            If VP3dOverlay.Children.Contains(CenterGizmo.YAxis) Then
                VP3dOverlay.Children.Remove(CenterGizmo.YAxis)
            End If

            If VP3dOverlay.Children.Contains(CenterGizmo.ZAxis) Then
                VP3dOverlay.Children.Remove(CenterGizmo.ZAxis)
            End If

            If VP3dOverlay.Children.Contains(Gizmo.XAxis) Then
                VP3dOverlay.Children.Remove(Gizmo.XAxis)
            End If
            If VP3dOverlay.Children.Contains(Gizmo.YAxis) Then
                VP3dOverlay.Children.Remove(Gizmo.YAxis)
            End If
            If VP3dOverlay.Children.Contains(Gizmo.ZAxis) Then
                VP3dOverlay.Children.Remove(Gizmo.ZAxis)
            End If

        Else



            ' And is not short-circuiting, so both flags are read; grid and center gizmo can
            ' appear only when both are set, and otherwise they are removed below.
            If advMode And isWarp3D Then
                If ShowGridLines Then
                    If Not VP3dOverlay.Children.Contains(Grid) Then
                        VP3dOverlay.Children.Add(Grid)
                    End If
                    If Not VP3dOverlay.Children.Contains(Origin) Then
                        VP3dOverlay.Children.Add(Origin)
                    End If
                Else
                    If VP3dOverlay.Children.Contains(Grid) Then
                        VP3dOverlay.Children.Remove(Grid)
                    End If
                    If VP3dOverlay.Children.Contains(Origin) Then
                        VP3dOverlay.Children.Remove(Origin)
                    End If
                End If

                If ShowCenterGizmo Then
                    If Not VP3dOverlay.Children.Contains(CenterGizmo.XAxis) Then
                        VP3dOverlay.Children.Add(CenterGizmo.XAxis)
                    End If

                    If Not VP3dOverlay.Children.Contains(CenterGizmo.YAxis) Then
                        VP3dOverlay.Children.Add(CenterGizmo.YAxis)
                    End If

                    If Not VP3dOverlay.Children.Contains(CenterGizmo.ZAxis) Then
                        VP3dOverlay.Children.Add(CenterGizmo.ZAxis)
                    End If
                Else
                    If VP3dOverlay.Children.Contains(CenterGizmo.XAxis) Then
                        VP3dOverlay.Children.Remove(CenterGizmo.XAxis)
                    End If

                    If VP3dOverlay.Children.Contains(CenterGizmo.YAxis) Then
                        VP3dOverlay.Children.Remove(CenterGizmo.YAxis)
                    End If

                    If VP3dOverlay.Children.Contains(CenterGizmo.ZAxis) Then
                        VP3dOverlay.Children.Remove(CenterGizmo.ZAxis)
                    End If
                End If

            Else
                If VP3dOverlay.Children.Contains(Grid) Then
                    VP3dOverlay.Children.Remove(Grid)
                End If
                If VP3dOverlay.Children.Contains(Origin) Then
                    VP3dOverlay.Children.Remove(Origin)
                End If

                If VP3dOverlay.Children.Contains(CenterGizmo.XAxis) Then
                    VP3dOverlay.Children.Remove(CenterGizmo.XAxis)
                End If

                If VP3dOverlay.Children.Contains(CenterGizmo.YAxis) Then
                    VP3dOverlay.Children.Remove(CenterGizmo.YAxis)
                End If

                If VP3dOverlay.Children.Contains(CenterGizmo.ZAxis) Then
                    VP3dOverlay.Children.Remove(CenterGizmo.ZAxis)
                End If
            End If

            '//main mesh
            If ShowGizmo Then
                ' Mesh gizmo visibility depends only on ShowGizmo and on whether any mesh exists,
                ' not on advMode or isWarp3D.
                If Not VP3dOverlay.Children.Contains(Gizmo.XAxis) Then
                    VP3dOverlay.Children.Add(Gizmo.XAxis)
                End If

                If Not VP3dOverlay.Children.Contains(Gizmo.YAxis) Then
                    VP3dOverlay.Children.Add(Gizmo.YAxis)
                End If

                If Not VP3dOverlay.Children.Contains(Gizmo.ZAxis) Then
                    VP3dOverlay.Children.Add(Gizmo.ZAxis)
                End If

                ' Both name tests are case-sensitive substring checks and both run, so a name
                ' containing "Mesh" and "3d" ends up centred by the second. If neither matches,
                ' Gizmo.Center keeps its previous value.
                If CurrentMeshName.Contains("Mesh") Then
                    ' Centre is bounds origin plus half the size on each axis, with X negated:
                    ' Bounds.X = 1 and SizeX = 2 give 2, stored as -2. Y and Z are not negated.
                    Thecenter.X = (-1) * (geometryModel3D.Bounds.X + geometryModel3D.Bounds.SizeX / 2)
                    Thecenter.Y = geometryModel3D.Bounds.Y + geometryModel3D.Bounds.SizeY / 2
                    Thecenter.Z = geometryModel3D.Bounds.Z + geometryModel3D.Bounds.SizeZ / 2
                    Gizmo.Center = Thecenter
                End If

                If CurrentMeshName.Contains("3d") Then
                    If MeshCol.Contains(CurrentMeshName) Then
                        ' These meshes use their own Out3dsGeometry3D bounds with no X negation; a
                        ' name missing from MeshCol leaves the centre unchanged.
                        Thecenter.X = CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Bounds.X + CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Bounds.SizeX / 2
                        Thecenter.Y = CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Bounds.Y + CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Bounds.SizeY / 2
                        Thecenter.Z = CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Bounds.Z + CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Bounds.SizeZ / 2
                        Gizmo.Center = Thecenter
                    End If
                End If

                ' With no meshes the axes just added are removed again in the same call, so the
                ' gizmo does not stay visible on an empty scene.
                If MeshCol.Count = 0 Then
                    If VP3dOverlay.Children.Contains(Gizmo.XAxis) Then
                        VP3dOverlay.Children.Remove(Gizmo.XAxis)
                    End If

                    If VP3dOverlay.Children.Contains(Gizmo.YAxis) Then
                        VP3dOverlay.Children.Remove(Gizmo.YAxis)
                    End If

                    If VP3dOverlay.Children.Contains(Gizmo.ZAxis) Then
                        VP3dOverlay.Children.Remove(Gizmo.ZAxis)
                    End If
                End If
            Else
                If VP3dOverlay.Children.Contains(Gizmo.XAxis) Then
                    VP3dOverlay.Children.Remove(Gizmo.XAxis)
                End If

                If VP3dOverlay.Children.Contains(Gizmo.YAxis) Then
                    VP3dOverlay.Children.Remove(Gizmo.YAxis)
                End If

                If VP3dOverlay.Children.Contains(Gizmo.ZAxis) Then
                    VP3dOverlay.Children.Remove(Gizmo.ZAxis)
                End If
            End If



        End If
    End Sub

    Public Sub ShowBG()

        ShowHostBG = True
        ' ShowHostBG is set even without an image, so the flag can be true while the canvas keeps
        ' its old background and changesmade stays untouched.
        If imgBGBrush.ImageSource IsNot Nothing Then
            wpfCanvas.Background = imgBGBrush
            changesmade = True
        End If

    End Sub

    Public Sub HideBG()
        ShowHostBG = False
        ' Hiding always replaces the brush with opaque black rather than clearing it, and marks a
        ' change even if the background was already hidden.
        wpfCanvas.Background = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 0, 0, 0))
        changesmade = True
    End Sub

    Public Sub ShowMarkerOverlay()
        For Each lMarker As MarkerItem In MarkerCol
            ' These are the 2D markers in wpfgrid, separate from the 3D sphere and ID visuals
            ' handled by Update3DMarker.
            If Not wpfgrid.Children.Contains(lMarker.WPFMarker) Then
                wpfgrid.Children.Add(lMarker.WPFMarker)
            End If
        Next
        changesmade = True
    End Sub

    Public Sub HideMarkerOverlay()
        For Each lMarker As MarkerItem In MarkerCol
            If wpfgrid.Children.Contains(lMarker.WPFMarker) Then
                wpfgrid.Children.Remove(lMarker.WPFMarker)
            End If
        Next
        changesmade = True
    End Sub

    Public Sub ShowWire()
        ShowSwire = True
        For Each lMesh As MeshItem In MeshCol
            ' The flag is set before UpdateWireBrush so each mesh rebuilds its brush from the new
            ' state.
            lMesh.DoDrawMesh = True
            lMesh.UpdateWireBrush()
        Next
        changesmade = True
    End Sub

    Public Sub HideWire()
        ShowSwire = False
        For Each lMesh As MeshItem In MeshCol
            lMesh.DoDrawMesh = False
            lMesh.UpdateWireBrush()
        Next
        changesmade = True
    End Sub

    Public Sub ShowFFDWire()
        ' Only the flag and changesmade change here; no mesh or visual is redrawn by this routine.
        ShowFwire = True

        changesmade = True
    End Sub

    Public Sub HideFFDWire()
        ShowFwire = False

        changesmade = True
    End Sub

    ''' <summary>
    ''' Toggles NotInUse for every selected point of OutP: an active point is deactivated and a
    ''' deactivated one reactivated, so running it twice restores the original state.
    ''' </summary>
    Private Sub DeactivateSelectedMeshPoint()
        Dim x As Integer
        Dim y As Integer

        ' Both bounds are inclusive, so the grid has (ResolutionX+1) by (ResolutionY+1) points:
        ' ResolutionX = 2 and ResolutionY = 1 visit 6 points. OutP must be dimensioned to at least
        ' these bounds.
        For y = 0 To ResolutionY
            For x = 0 To ResolutionX
                If OutP(x, y).selected Then

                    If OutP(x, y).NotInUse Then
                        OutP(x, y).NotInUse = False
                        ' When connected, the new state is passed on point by point; without a
                        ' connection only the local flag changes.
                        If isConnected Then
                            UpdateOutPDeactivation(x, y, False)
                        End If
                    Else
                        OutP(x, y).NotInUse = True
                        If isConnected Then
                            UpdateOutPDeactivation(x, y, True)
                        End If
                    End If

                End If

            Next
        Next


    End Sub

#End Region

End Class
