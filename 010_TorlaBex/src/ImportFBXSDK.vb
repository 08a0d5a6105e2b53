' Imports a file through the FBXSDK wrapper into the program's mesh list as WPF MeshGeometry3D
' data. One function starts the SDK, loads the file, optionally asks for a scale factor and shows
' a progress window. It reads each object's triangles into a scratch mesh in world space, then
' copies them into either one merged mesh or one mesh per object. It can also add the file's
' cameras to the toolbox. The SDK must be initialised before LoadFile and is shut down before each
' return after a successful init.
Imports System.Windows.Media.Media3D
Imports System.Text

Module ImportFBXSDK

    ''' <summary>
    ''' Returns True when the import runs to the end. It returns False when init or load throws, or
    ''' when the scale dialog is cancelled, because Exit Function leaves the Boolean result at its
    ''' default. iscalefactor is ByRef and receives the factor chosen in the dialog. loadparts picks
    ''' one mesh per object instead of one merged mesh.
    ''' </summary>
    Public Function ImportFromFBXSDK(ByVal Filename As String, Optional ByRef iscalefactor As Double = 1.0, Optional ByVal askforscaling As Boolean = True, Optional ByVal loadparts As Boolean = False, Optional ByVal ImportCamera As Boolean = True, Optional ByVal showprogressdialog As Boolean = True) As Boolean
        Try
            ' Init failure returns at once without calling ShutDownSDK; every later early exit
            ' does shut the SDK down.
            FBXSDK.InitSDK()
        Catch ex As Exception
            Sellaza.Tools.Ui.MsgBox.Show("FBX Init SDK ERROR:" & vbNewLine & ex.ToString)
            Return False
        End Try

        Dim iArr As Byte() = Encoding.UTF8.GetBytes(Filename)
        ' ReDim to an upper bound of Length adds one element, which is zero, so the UTF-8 buffer
        ' ends with a terminating zero byte before its first element is passed to LoadFile.
        ReDim Preserve iArr(iArr.Length)

        Try
            FBXSDK.LoadFile(iArr(0))
        Catch ex As Exception
            Sellaza.Tools.Ui.MsgBox.Show(ex.ToString)
            Try
                FBXSDK.ShutDownSDK()
            Catch shutEx As Exception
            End Try
            Return False
        End Try

        Dim ObjCount As Integer = FBXSDK.GetObjectCount
        ' With no objects reported, the object loops do not run.

        Dim scalef As Double = 1.0
        ' These offsets are added to every scaled vertex and stay 0.0 in this function.
        Dim ox As Double = 0.0
        Dim oy As Double = 0.0
        Dim oz As Double = 0.0

        ' Without the dialog, scalef stays 1.0 and any value passed in iscalefactor is not applied
        ' to the vertices.
        If askforscaling Then
            Dim ImpScaleForm As New ImportFBXRescale
            If ImpScaleForm.ShowDialog(General.toolbox) <> Windows.Forms.DialogResult.OK Then
                Try
                    FBXSDK.ShutDownSDK()
                Catch ex As Exception
                End Try
                Exit Function
            End If
            iscalefactor = ImpScaleForm.Factor
            scalef = iscalefactor
        End If

        If showprogressdialog Then
            ' Places the progress window relative to the toolbox, offset by half the window's own
            ' width and height.
            TorlaBex.PGB.Location = New System.Drawing.Point(General.toolbox.Location.X + CInt(TorlaBex.PGB.Width / 2), General.toolbox.Location.Y + CInt(TorlaBex.PGB.Height / 2))
            TorlaBex.PGB.Show()
            TorlaBex.PGB.TopMost = True
            TorlaBex.PGB.BringToFront()
            TorlaBex.PGB.ProgressBar1.Value = 0
            TorlaBex.PGB.Label1.Text = "Loading File..."
        End If

        ' MeshOut collects all objects in merged mode; startpoint is the number of positions
        ' already added, so each object's indices can be shifted into the combined numbering.
        Dim MeshOut As New MeshGeometry3D
        Dim ModelOut As New ModelVisual3D
        Dim startpoint As Integer = 0

        MeshOut.Positions.Clear()
        MeshOut.TriangleIndices.Clear()
        MeshOut.Normals.Clear()
        MeshOut.TextureCoordinates.Clear()

        If Not loadparts Then
            ' Object numbers passed to FBXSDK run from 1 to ObjCount.
            For objnr = 1 To ObjCount

                If showprogressdialog Then
                    TorlaBex.PGB.ProgressBar1.Value = 0
                    TorlaBex.PGB.Label1.Text = "Loading Object " & objnr
                End If

                Dim MeshSG As New MeshGeometry3D
                Dim numpoly As Integer = FBXSDK.GetObjectPolyCount(objnr)
                Dim actvert As Integer = 0
                Dim tmat As New Matrix3D
                Dim vx, vy, vz, nx, ny, nz, tu, tv As Double

                ' Each Matrix3D property is passed ByRef, so VB copies the returned values back
                ' into tmat after the call. The translation arrives in OffsetX/Y/Z.
                FBXSDK.GetObjectGlobalTransformMatrix(objnr, tmat.M11, _
                                                      tmat.M12, _
                                                      tmat.M13, _
                                                      tmat.M14, _
                                                      tmat.M21, _
                                                      tmat.M22, _
                                                      tmat.M23, _
                                                      tmat.M24, _
                                                      tmat.M31, _
                                                      tmat.M32, _
                                                      tmat.M33, _
                                                      tmat.M34, _
                                                      tmat.OffsetX, _
                                                      tmat.OffsetY, _
                                                      tmat.OffsetZ, _
                                                      tmat.M44)

                Dim ctime As Date = Now

                For i = 0 To numpoly - 1

                    ' Progress is updated at most every 500 ms, and DoEvents lets the window
                    ' repaint during long loops; for example face 250 of 1000 shows 25 percent.
                    If showprogressdialog AndAlso Now > ctime.AddMilliseconds(500) Then
                        ctime = Now
                        TorlaBex.PGB.ProgressBar1.Value = CInt((i / numpoly) * 100)
                        TorlaBex.PGB.Label1.Text = "Loading Object " & objnr & " | " & ObjCount & " Faces " & i + 1 & " | " & numpoly
                        Application.DoEvents()
                    End If

                    Dim nverts As Integer = FBXSDK.GetObjectPolyVertexCount(objnr, i)
                    ' Every triangle corner becomes a new vertex with its own index, so no
                    ' vertices are shared: with only triangles, face i uses indices 3i, 3i+1 and
                    ' 3i+2.
                    If nverts = 3 Then
                        For j = 0 To nverts - 1
                            FBXSDK.GetObjectVertex(objnr, i, j, vx, vy, vz, nx, ny, nz, tu, tv)
                            Dim TPoint As Point3D = New Point3D(vx, vy, vz)
                            ' Points get the full global transform. Matrix3D.Transform on a
                            ' Vector3D ignores the translation, so normals get only the linear
                            ' part and are renormalised because that part may scale them.
                            Dim NPoint As Point3D = tmat.Transform(TPoint)

                            MeshSG.Positions.Add(New Point3D(NPoint.X, NPoint.Y, NPoint.Z))
                            Dim TNormal As New Vector3D(nx, ny, nz)
                            Dim NNormal As Vector3D = tmat.Transform(TNormal)
                            NNormal.Normalize()
                            MeshSG.Normals.Add(New Vector3D(NNormal.X, NNormal.Y, NNormal.Z))
                            MeshSG.TextureCoordinates.Add(New Windows.Point(tu, tv))
                            MeshSG.TriangleIndices.Add(actvert)

                            actvert += 1
                        Next
                    End If

                    ' A face with more than three vertices shows the message and stops reading the
                    ' rest of this object's faces. Faces with fewer than three vertices are
                    ' skipped silently.
                    If nverts > 3 Then
                        Sellaza.Tools.Ui.MsgBox.Show("Polygon with invalid vertex count found." & vbNewLine & "Please use Editable Meshes, or export FBX with triangulate option on.", "FBX Polygon Vertex Count Error", Windows.Forms.MessageBoxButtons.OK)
                        Exit For
                    End If
                Next

                ' Scaling is applied after the world transform. For example, with scalef 2.54 a
                ' world point (1, 2, 0) becomes (2.54, 5.08, 0).
                For k = 0 To MeshSG.Positions.Count - 1
                    Dim NewVert As New Point3D(MeshSG.Positions(k).X * scalef + ox, _
                                               MeshSG.Positions(k).Y * scalef + oy, _
                                               MeshSG.Positions(k).Z * scalef + oz)
                    MeshOut.Positions.Add(NewVert)
                Next
                For k = 0 To MeshSG.TriangleIndices.Count - 1
                    ' If the first object added 300 positions, the second object's local index 0
                    ' becomes 300 in MeshOut.
                    MeshOut.TriangleIndices.Add(MeshSG.TriangleIndices(k) + startpoint)
                Next
                For k = 0 To MeshSG.Normals.Count - 1
                    MeshOut.Normals.Add(MeshSG.Normals(k))
                Next

                ' Fallback for a mesh without normals: each vertex first gets a zero normal, and
                ' then each triangle overwrites its three corners with the face normal.
                If MeshSG.Normals.Count = 0 Then
                    Dim ZeroNorm As New Vector3D(0.0, 0.0, 0.0)
                    For l = 0 To MeshSG.Positions.Count - 1
                        MeshOut.Normals.Add(ZeroNorm)
                    Next

                    Dim ind1, ind2, ind3 As Integer
                    Dim nvect1, nvect2, resnorm As Vector3D

                    For k = 0 To MeshSG.TriangleIndices.Count - 1 Step 3
                        ind1 = MeshSG.TriangleIndices(k)
                        ind2 = MeshSG.TriangleIndices(k + 1)
                        ind3 = MeshSG.TriangleIndices(k + 2)

                        ind1 += startpoint
                        ind2 += startpoint
                        ind3 += startpoint

                        ' The face normal is the cross product of edge v1→v2 and edge v2→v3, so
                        ' its direction follows the winding order of the three indices.
                        nvect1 = New Vector3D(
                            MeshSG.Positions(ind2).X - MeshSG.Positions(ind1).X,
                            MeshSG.Positions(ind2).Y - MeshSG.Positions(ind1).Y,
                            MeshSG.Positions(ind2).Z - MeshSG.Positions(ind1).Z)

                        nvect2 = New Vector3D(
                            MeshSG.Positions(ind3).X - MeshSG.Positions(ind2).X,
                            MeshSG.Positions(ind3).Y - MeshSG.Positions(ind2).Y,
                            MeshSG.Positions(ind3).Z - MeshSG.Positions(ind2).Z)

                        resnorm = Vector3D.CrossProduct(nvect1, nvect2)
                        resnorm.Normalize()

                        MeshOut.Normals(ind1) = resnorm
                        MeshOut.Normals(ind2) = resnorm
                        MeshOut.Normals(ind3) = resnorm
                    Next
                End If

                ' Keeps exactly one texture coordinate per position: all zeros when the counts
                ' differ. Otherwise V is flipped to 1 − v, so v 0.25 becomes 0.75.
                If MeshSG.TextureCoordinates.Count <> MeshSG.Positions.Count Then
                    For l = 0 To MeshSG.Positions.Count - 1
                        Dim tc As New Windows.Point(0.0, 0.0)
                        MeshOut.TextureCoordinates.Add(tc)
                    Next
                Else
                    For l = 0 To MeshSG.TextureCoordinates.Count - 1

                        Dim tcx As Double = MeshSG.TextureCoordinates(l).X
                        Dim tcy As Double = 1.0 - MeshSG.TextureCoordinates(l).Y
                        Dim tc As New Windows.Point(tcx, tcy)
                        MeshOut.TextureCoordinates.Add(tc)
                    Next
                End If

                ' Advances the index base by this object's vertex count so that the next object's
                ' indices follow on.
                startpoint += MeshSG.Positions.Count
            Next

        End If

        ' In merged mode a single list item is added, even when there were no objects. The name
        ' uses the incremented counter, for example MeshIndex 4 gives "3ds Obj5". It is then
        ' selected in the toolbox.
        If Not loadparts Then
            TorlaBex.MeshIndex += 1
            TorlaBex.CurrentMeshName = "3ds Obj" & TorlaBex.MeshIndex
            TorlaBex.AddMeshListItem3DS(TorlaBex.CurrentMeshName, ModelOut, MeshOut, Nothing)
            General.toolbox.RefreshMeshItemList()
            General.toolbox.tscmbMeshlist.SelectedItem = TorlaBex.CurrentMeshName
            TorlaBex.changesmade = True
        End If

        ' If the current name is not in MeshCol, the first item is chosen instead; the collection
        ' is indexed from 1.
        If Not TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) AndAlso TorlaBex.MeshCol.Count > 0 Then
            TorlaBex.CurrentMeshName = CType(TorlaBex.MeshCol(1), MeshItem).Name
        End If

        If loadparts Then
            ' Only a message is shown here. The loop below does not run, and the function still
            ' goes on to cameras and returns True.
            If ObjCount = 0 Then
                Sellaza.Tools.Ui.MsgBox.Show("No Triangle-Mesh data found in file" & vbNewLine & "No object can be imported", "Object Import failed", Windows.Forms.MessageBoxButtons.OK)
            End If

            For objnr = 1 To ObjCount
                Dim MeshSG As New MeshGeometry3D
                Dim MeshOut2 As New MeshGeometry3D
                Dim ModelOut2 As New ModelVisual3D

                MeshOut2.Positions.Clear()
                MeshOut2.TriangleIndices.Clear()
                MeshOut2.Normals.Clear()
                MeshOut2.TextureCoordinates.Clear()

                Dim numpoly As Integer = FBXSDK.GetObjectPolyCount(objnr)
                Dim actvert As Integer = 0

                Dim otx, oty, otz As Double
                Dim vx, vy, vz, nx, ny, nz, tu, tv As Double

                FBXSDK.GetObjectTranslation(objnr, otx, oty, otz)
                Console.WriteLine(otx & "   " & oty & "   " & otz)

                Dim tmat As New Matrix3D

                FBXSDK.GetObjectGlobalTransformMatrix(objnr, tmat.M11, _
                                                      tmat.M12, _
                                                      tmat.M13, _
                                                      tmat.M14, _
                                                      tmat.M21, _
                                                      tmat.M22, _
                                                      tmat.M23, _
                                                      tmat.M24, _
                                                      tmat.M31, _
                                                      tmat.M32, _
                                                      tmat.M33, _
                                                      tmat.M34, _
                                                      tmat.OffsetX, _
                                                      tmat.OffsetY, _
                                                      tmat.OffsetZ, _
                                                      tmat.M44)


                ' This mode reads only faces with three vertices; other faces are skipped.
                For i = 0 To numpoly - 1
                    Dim nverts As Integer = FBXSDK.GetObjectPolyVertexCount(objnr, i)
                    If nverts <> 3 Then Continue For

                    For j = 0 To nverts - 1
                        FBXSDK.GetObjectVertex(objnr, i, j, vx, vy, vz, nx, ny, nz, tu, tv)

                        Dim TPoint As Point3D = New Point3D(vx, vy, vz)
                        Dim NPoint As Point3D = tmat.Transform(TPoint)

                        MeshSG.Positions.Add(New Point3D(NPoint.X, NPoint.Y, NPoint.Z))

                        Dim TNormal As New Vector3D(nx, ny, nz)
                        Dim NNormal As Vector3D = tmat.Transform(TNormal)
                        NNormal.Normalize()

                        MeshSG.Normals.Add(New Vector3D(NNormal.X, NNormal.Y, NNormal.Z))
                        MeshSG.TextureCoordinates.Add(New Windows.Point(tu, tv))
                        MeshSG.TriangleIndices.Add(actvert)

                        actvert += 1
                    Next
                Next

                ' This mode never runs the merged loop and resets startpoint after each object, so
                ' startpoint is 0 here and the indices stay local to each object.
                For k = 0 To MeshSG.Positions.Count - 1
                    Dim NewVert As New Point3D(MeshSG.Positions(k).X * scalef + ox, _
                                               MeshSG.Positions(k).Y * scalef + oy, _
                                               MeshSG.Positions(k).Z * scalef + oz)
                    MeshOut2.Positions.Add(NewVert)
                Next

                For k = 0 To MeshSG.TriangleIndices.Count - 1
                    MeshOut2.TriangleIndices.Add(MeshSG.TriangleIndices(k) + startpoint)
                Next

                For k = 0 To MeshSG.Normals.Count - 1
                    MeshOut2.Normals.Add(MeshSG.Normals(k))
                Next

                If MeshSG.Normals.Count = 0 Then
                    Dim ZeroNorm As New Vector3D(0.0, 0.0, 0.0)
                    For l = 0 To MeshSG.Positions.Count - 1
                        MeshOut2.Normals.Add(ZeroNorm)
                    Next

                    Dim ind1, ind2, ind3 As Integer
                    Dim nvect1, nvect2, resnorm As Vector3D

                    For k = 0 To MeshSG.TriangleIndices.Count - 1 Step 3
                        ind1 = MeshSG.TriangleIndices(k)
                        ind2 = MeshSG.TriangleIndices(k + 1)
                        ind3 = MeshSG.TriangleIndices(k + 2)

                        nvect1 = New Vector3D(
                            MeshSG.Positions(ind2).X - MeshSG.Positions(ind1).X,
                            MeshSG.Positions(ind2).Y - MeshSG.Positions(ind1).Y,
                            MeshSG.Positions(ind2).Z - MeshSG.Positions(ind1).Z)

                        nvect2 = New Vector3D(
                            MeshSG.Positions(ind3).X - MeshSG.Positions(ind2).X,
                            MeshSG.Positions(ind3).Y - MeshSG.Positions(ind2).Y,
                            MeshSG.Positions(ind3).Z - MeshSG.Positions(ind2).Z)

                        resnorm = Vector3D.CrossProduct(nvect1, nvect2)
                        resnorm.Normalize()

                        MeshOut2.Normals(ind1) = resnorm
                        MeshOut2.Normals(ind2) = resnorm
                        MeshOut2.Normals(ind3) = resnorm
                    Next
                End If

                If MeshSG.TextureCoordinates.Count <> MeshSG.Positions.Count Then
                    For l = 0 To MeshSG.Positions.Count - 1
                        Dim tc As New Windows.Point(0.0, 0.0)
                        MeshOut2.TextureCoordinates.Add(tc)
                    Next
                Else
                    For l = 0 To MeshSG.TextureCoordinates.Count - 1

                        Dim tcx As Double = MeshSG.TextureCoordinates(l).X
                        Dim tcy As Double = 1.0 - MeshSG.TextureCoordinates(l).Y
                        Dim tc As New Windows.Point(tcx, tcy)
                        MeshOut2.TextureCoordinates.Add(tc)
                    Next
                End If

                ' Each object becomes its own list item with the next counter value and is
                ' selected in the toolbox in turn.
                TorlaBex.MeshIndex += 1
                TorlaBex.CurrentMeshName = "3ds Obj" & TorlaBex.MeshIndex
                TorlaBex.AddMeshListItem3DS(TorlaBex.CurrentMeshName, ModelOut2, MeshOut2, Nothing)
                General.toolbox.RefreshMeshItemList()
                General.toolbox.tscmbMeshlist.SelectedItem = TorlaBex.CurrentMeshName
                TorlaBex.changesmade = True

                startpoint = 0
            Next
        End If

        If ImportCamera Then
            Dim camcount As Integer = FBXSDK.GetCameraCount
            Dim camZ, camX, camY, camRX, camRY, camRZ, camTgtX, camTgtY, camTgtZ, fov, far, near, mat As Double

            For cur = 1 To camcount

                FBXSDK.GetCameraData(cur, camX, camY, camZ, camRX, camRY, camRZ, camTgtY, camTgtZ, camTgtX, mat, fov, near, far)

                ' The clip distances read from the file are replaced by a fixed near of 5 and far
                ' of 50000 for every camera.
                far = 50000.0
                near = 5.0

                ' The Z position and Z rotation are negated, which mirrors the camera position
                ' across the XY plane. The zero arguments and 1.0 are fixed values.
                General.toolbox.AddCamFromValues(camX, camY, -camZ, camRX, camRY, -camRZ, 0.0, 0.0, near, far, mat, fov, 1.0)
            Next
        End If

        ' Hidden on every successful path, also when showprogressdialog was False.
        TorlaBex.PGB.Hide()

        Try
            ' Exceptions from shutdown are ignored, so a shutdown failure does not change the True
            ' result.
            FBXSDK.ShutDownSDK()
        Catch ex As Exception

        End Try

        Return True

    End Function
End Module
