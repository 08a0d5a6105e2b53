' A dialog that shifts vertices of the current TorlaBex mesh by the amounts in numX, numY and
' numZ, with each axis gated by its checkbox. Apply picks its target from the draw mode and from
' whether the mesh name contains "Mesh" or "3d". It edits InP grid points, OutP offsets or the
' Point3D positions of a 3D geometry. For the 2D targets, m_unitmode decides whether X and Y
' amounts are scaled to the warp size or applied raw. Every branch then sets TorlaBex flags so the
' change is saved and the morph is recomputed.
Imports Microsoft.VisualBasic.ControlChars
Imports System
Imports System.Text
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Windows.Media.Media3D


Public Class RelativePositionEditor

    ''' <summary>
    ''' Apply leaves the dialog open, so each click adds the same shift again and the moves build
    ''' up.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Apply()
    End Sub


    ''' <summary>
    ''' Closing undoes nothing, because every earlier Apply has already written into TorlaBex.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The five mode checks are separate Ifs, not ElseIf, so a mesh name containing both "Mesh" and
    ''' "3d" would enter a 2D branch and a 3D branch in one call.
    ''' </summary>
    Private Sub Apply()
        Dim unit As Double = 16.0#
        ' With 800x600 the value is 12. A unit move of 1 on X gives 1/16*800 = 50, and on Y gives
        ' 1/12*600 = 50, so the same entry moves both axes the same distance.
        Dim cunit As Double = (CDbl(TorlaBex.WarpHeight) / CDbl(TorlaBex.WarpWidth)) * unit ' compensate for aspect ratio other wise y moves are out of sync with x moves
        ' In object mode the whole grid from 0 to NX and 0 to NY (both inclusive) is translated,
        ' and selection is ignored.
        If TorlaBex.dmode = TorlaBex.drawmode.obj And TorlaBex.CurrentMeshName.Contains("Mesh") Then
            For i As Integer = 0 To TorlaBex.NX
                For j As Integer = 0 To TorlaBex.NY
                    If cbxX.Checked Then
                        If m_unitmode Then
                            TorlaBex.InP(i, j).x += System.Convert.ToDouble(numX.Value) / unit * TorlaBex.WarpWidth
                        Else
                            TorlaBex.InP(i, j).x += System.Convert.ToDouble(numX.Value)

                        End If
                    End If

                    If cbxY.Checked Then
                        If m_unitmode Then
                            ' Y is subtracted, so a positive entry lowers the stored y value,
                            ' unlike the 3D branches, which add it.
                            TorlaBex.InP(i, j).y -= (System.Convert.ToDouble(numY.Value) / cunit) * TorlaBex.WarpHeight
                        Else
                            TorlaBex.InP(i, j).y -= System.Convert.ToDouble(numY.Value)
                        End If
                    End If
                    If cbxZ.Checked Then
                        If m_unitmode Then
                            ' Both cases do the same thing, so unit mode never scales Z.
                            TorlaBex.InP(i, j).z = TorlaBex.InP(i, j).z - System.Convert.ToDouble(numZ.Value)
                        Else
                            TorlaBex.InP(i, j).z = TorlaBex.InP(i, j).z - System.Convert.ToDouble(numZ.Value)
                        End If
                    End If
                Next
            Next
            ' These flags mark unsaved work and ask for a morph update, and Invalidate queues a
            ' repaint of the main form.
            TorlaBex.changesmade = True
            TorlaBex.exitwithsave = True
            TorlaBex.meshdirty = True
            TorlaBex.Invalidate()
            TorlaBex.doUpdateMorph = True

        End If
        ' FFD mode moves only points flagged selected or softSelected, and soft-selected points
        ' get the full amount with no weighting.
        If TorlaBex.dmode = TorlaBex.drawmode.ffd And TorlaBex.CurrentMeshName.Contains("Mesh") Then
            For i As Integer = 0 To TorlaBex.NX
                For j As Integer = 0 To TorlaBex.NY
                    If TorlaBex.InP(i, j).selected = True Or TorlaBex.InP(i, j).softSelected = True Then
                        If cbxX.Checked Then
                            If m_unitmode Then
                                TorlaBex.InP(i, j).x += System.Convert.ToDouble(numX.Value) / unit * TorlaBex.WarpWidth
                            Else
                                TorlaBex.InP(i, j).x += System.Convert.ToDouble(numX.Value)

                            End If
                        End If

                        If cbxY.Checked Then
                            If m_unitmode Then
                                TorlaBex.InP(i, j).y -= (System.Convert.ToDouble(numY.Value) / cunit) * TorlaBex.WarpHeight
                            Else
                                TorlaBex.InP(i, j).y -= System.Convert.ToDouble(numY.Value)
                            End If
                        End If
                        If cbxZ.Checked Then
                            If m_unitmode Then
                                TorlaBex.InP(i, j).z = TorlaBex.InP(i, j).z - System.Convert.ToDouble(numZ.Value)
                            Else
                                TorlaBex.InP(i, j).z = TorlaBex.InP(i, j).z - System.Convert.ToDouble(numZ.Value)
                            End If
                        End If

                    End If

                Next
            Next
            TorlaBex.changesmade = True
            TorlaBex.exitwithsave = True
            TorlaBex.meshdirty = True
            TorlaBex.Invalidate()
            TorlaBex.doUpdateMorph = True

        End If
        ' Mesh mode walks the output grid sized by ResolutionX and ResolutionY, and it changes the
        ' offsets while leaving the base positions alone.
        If TorlaBex.dmode = TorlaBex.drawmode.mesh And TorlaBex.CurrentMeshName.Contains("Mesh") Then
            For i As Integer = 0 To TorlaBex.ResolutionX
                For j As Integer = 0 To TorlaBex.ResolutionY
                    If TorlaBex.OutP(i, j).selected = True Or TorlaBex.OutP(i, j).softSelected = True Then
                        If cbxX.Checked Then
                            If m_unitmode Then
                                TorlaBex.OutP(i, j).xoffset += System.Convert.ToDouble(numX.Value) / unit * TorlaBex.WarpWidth
                            Else
                                TorlaBex.OutP(i, j).xoffset += System.Convert.ToDouble(numX.Value)

                            End If
                        End If

                        If cbxY.Checked Then
                            If m_unitmode Then
                                TorlaBex.OutP(i, j).yoffset -= (System.Convert.ToDouble(numY.Value) / cunit) * TorlaBex.WarpHeight
                            Else
                                TorlaBex.OutP(i, j).yoffset -= System.Convert.ToDouble(numY.Value)
                            End If
                        End If
                        If cbxZ.Checked Then
                            If m_unitmode Then
                                ' As with InP, the Z offset is the same in both modes.
                                TorlaBex.OutP(i, j).zoffset -= System.Convert.ToDouble(numZ.Value)
                            Else
                                TorlaBex.OutP(i, j).zoffset -= System.Convert.ToDouble(numZ.Value)
                            End If
                        End If

                    End If

                Next
            Next
            TorlaBex.changesmade = True
            TorlaBex.exitwithsave = True
            TorlaBex.meshdirty = True
            TorlaBex.Invalidate()
            TorlaBex.doUpdateMorph = True

        End If
        ' 3D object mode moves every position by the raw entries, with no unit scaling and no
        ' aspect correction.
        If TorlaBex.dmode = TorlaBex.drawmode.obj And TorlaBex.CurrentMeshName.Contains("3d") Then
            For i As Integer = 0 To CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1
                Dim x As Double = CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).X
                Dim y As Double = CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).Y
                Dim z As Double = CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).Z
                If cbxX.Checked Then
                    x += System.Convert.ToDouble(numX.Value)
                End If
                If cbxY.Checked Then
                    y += System.Convert.ToDouble(numY.Value)
                End If
                If cbxZ.Checked Then
                    z -= System.Convert.ToDouble(numZ.Value)
                End If
                ' Point3D is a structure, so changing Positions(i).X would only alter a copy, and
                ' a new Point3D must be written back through the indexer.
                CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i) = New Point3D(x, y, z)
            Next
            ' Unlike the 2D branches, this one sets neither meshdirty nor calls Invalidate. Any
            ' redraw relies on doUpdateMorph being handled elsewhere.
            TorlaBex.doUpdateMorph = True
            TorlaBex.changesmade = True
            TorlaBex.exitwithsave = True


        End If
        If TorlaBex.dmode = TorlaBex.drawmode.mesh And TorlaBex.CurrentMeshName.Contains("3d") Then
            ' Vertex3dsID indexes the geometry's Positions, so a vertex that appears twice in
            ' Out3dsSelectedVertices is moved twice.
            For Each v As TorlaBex.XYZVector In CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsSelectedVertices
                If v.selected = True Or v.softSelected = True Then
                    Dim x As Double = CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(v.Vertex3dsID).X
                    Dim y As Double = CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(v.Vertex3dsID).Y
                    Dim z As Double = CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(v.Vertex3dsID).Z
                    If cbxX.Checked Then
                        x += System.Convert.ToDouble(numX.Value)
                    End If
                    If cbxY.Checked Then
                        y += System.Convert.ToDouble(numY.Value)
                    End If
                    If cbxZ.Checked Then
                        z -= System.Convert.ToDouble(numZ.Value)
                    End If
                    ' The write-back is needed here too, because Point3D is a structure.
                    CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(v.Vertex3dsID) = New Point3D(x, y, z)
                End If
            Next
            TorlaBex.doUpdateMorph = True
            TorlaBex.changesmade = True
            TorlaBex.exitwithsave = True


        End If
    End Sub

    ''' <summary>
    ''' The load handler overrides this default for names containing "Mesh" or "3d". Otherwise it
    ''' stays in unit mode.
    ''' </summary>
    Private m_unitmode As Boolean = True ' true is unit mode.

    ''' <summary>
    ''' Each radio handler sets the flag from its own button's state, so whichever fires last when
    ''' the pair toggles still leaves the same value.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        If RadioButton1.Checked = True Then
            m_unitmode = True
        Else
            m_unitmode = False
        End If

    End Sub

    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        If RadioButton2.Checked = True Then
            m_unitmode = False
        Else
            m_unitmode = True
        End If
    End Sub

    ''' <summary>
    ''' For "3d" meshes the dialog locks into unit mode and disables the choice, since the 3D
    ''' branches ignore the flag anyway. For "Mesh" it starts in raw mode with the choice enabled.
    ''' If a name contains both, this later block wins.
    ''' </summary>
    Private Sub RelativePositionEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If TorlaBex.CurrentMeshName.Contains("3d") Then
            RadioButton1.Checked = True
            RadioButton2.Checked = False
            m_unitmode = True
            RadioButton1.Enabled = False
            RadioButton2.Enabled = False
        End If
        If TorlaBex.CurrentMeshName.Contains("Mesh") Then
            RadioButton1.Checked = False
            RadioButton2.Checked = True
            m_unitmode = False
            RadioButton1.Enabled = True
            RadioButton2.Enabled = True
        End If
    End Sub
End Class
