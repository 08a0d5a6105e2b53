' Toolbox check boxes turn the FFD wire and the mesh wire on and off in TorlaBex, and the X
' resolution spin box rebuilds the output grid. Each toggle sets a draw flag, shows or hides the
' wire, and repaints. When TorlaBex is connected, it also passes the change on. Unless
' MuteValueChangedEvents is set, the resolution handler does the following in order: it restarts
' the undo buffer, stores the new X resolution on TorlaBex and on the current mesh item, and
' prepares circular mesh types. It then resets every grid point and remaps circular meshes.
' Finally it repaints and refreshes the texture.
Partial Public Class ToolboxDialog
    Inherits System.Windows.Forms.Form

    Private Sub cbxFFD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxFFD.Click
        UpdateFFD()
    End Sub
    Sub UpdateFFD()
        ' The flag follows the box's state before either branch runs, so both branches and the
        ' queued repaint see the same value.
        TorlaBex.doDrawFFD = cbxFFD.Checked
        If cbxFFD.Checked = True Then
            TorlaBex.ShowFFDWire()
            TorlaBex.Invalidate()
            ' The local view always changes, but the connected update is sent only when a link
            ' exists.
            If TorlaBex.isConnected = True Then
                TorlaBex.UpdateShowFFD()
            End If
        Else
            TorlaBex.HideFFDWire()
            TorlaBex.Invalidate()
            If TorlaBex.isConnected = True Then
                TorlaBex.UpdateHideFFD()
            End If
        End If
    End Sub
    Private Sub cbxMesh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxMesh.Click
        UpdateMesh()
    End Sub
    ''' <summary>
    ''' This mirrors UpdateFFD, except that doDrawMesh is set inside each branch.
    ''' </summary>
    Sub UpdateMesh()
        If cbxMesh.Checked = True Then
            TorlaBex.doDrawMesh = True
            TorlaBex.ShowWire()
            TorlaBex.Invalidate()
            If TorlaBex.isConnected = True Then
                TorlaBex.UpdateShowMesh()
            End If
        Else
            TorlaBex.doDrawMesh = False
            TorlaBex.HideWire()
            TorlaBex.Invalidate()
            If TorlaBex.isConnected = True Then
                TorlaBex.UpdateHideMesh()
            End If
        End If
    End Sub
    Private Sub numResX_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numResX.ValueChanged
        ' The mute flag lets code set numResX without starting a grid rebuild.
        If Not MuteValueChangedEvents Then
            TorlaBex.InitUndoBuffer()
            TorlaBex.changesmade = True
            TorlaBex.exitwithsave = True
            TorlaBex.deselectOutP()
            TorlaBex.ResolutionX = CInt(numResX.Value)
            If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).ResolutionX = CInt(numResX.Value)
            ' Both resolutions are sent, with Y read unchanged from numResY.
            If TorlaBex.isConnected Then TorlaBex.UpdateOutPResolution(CInt(numResX.Value), CInt(numResY.Value)) ' for faster updating of M400
            If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then
                ' Circular types are initialised before the reset loop and are remapped after it.
                Select Case CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Type ' get back circular mesh
                    Case TorlaBex.Meshtypes.CircularDomeMaster
                        TorlaBex.initCircularDomeMaster()
                    Case TorlaBex.Meshtypes.CircularSphereMap
                        TorlaBex.initCircularSphericalMap()
                End Select
            End If
            ' Both bounds are inclusive, so a resolution of N gives N+1 points per axis. For
            ' example, ResolutionX = 4 gives u values of 0, 0.25, 0.5, 0.75 and 1. The / operator
            ' divides in floating point, so the values are not truncated.
            For i As Integer = 0 To TorlaBex.ResolutionX
                For j As Integer = 0 To TorlaBex.ResolutionY
                    TorlaBex.OutP(i, j).xoffset = 0
                    TorlaBex.OutP(i, j).yoffset = 0
                    TorlaBex.OutP(i, j).zoffset = 0
                    TorlaBex.OutP(i, j).u = i * 1 / TorlaBex.ResolutionX
                    ' v is flipped, running from 1 at j = 0 down to 0 at j = ResolutionY.
                    TorlaBex.OutP(i, j).v = 1 - j * 1 / TorlaBex.ResolutionY
                    TorlaBex.OutP(i, j).uoffset = 0
                    TorlaBex.OutP(i, j).voffset = 0
                    If TorlaBex.isConnected Then TorlaBex.UpdateOutP(i, j, 0, 0)

                    ' The stored mesh item gets the same reset, so its grid matches TorlaBex.OutP.
                    If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).OutP(i, j).xoffset = 0
                    If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).OutP(i, j).yoffset = 0
                    If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).OutP(i, j).u = i * 1 / TorlaBex.ResolutionX
                    If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).OutP(i, j).v = 1 - j * 1 / TorlaBex.ResolutionY
                    If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).OutP(i, j).uoffset = 0
                    If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).OutP(i, j).voffset = 0
                Next
            Next

            If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then
                Select Case CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Type ' get back circular mesh
                    Case TorlaBex.Meshtypes.CircularDomeMaster
                        ' The dome type gets planarMap(True), and the sphere map type gets
                        ' planarMap1to1.
                        TorlaBex.planarMap(True)
                    Case TorlaBex.Meshtypes.CircularSphereMap
                        TorlaBex.planarMap1to1()
                End Select
            End If
            TorlaBex.Invalidate()

            ' The texture is refreshed last, once every grid point holds its final value.
            TorlaBex.UpdateTexture()
        End If
    End Sub
End Class
