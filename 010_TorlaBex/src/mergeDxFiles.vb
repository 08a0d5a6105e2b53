' Reads text-format DirectX .x meshes, joins their vertex, face, normal and texture-coordinate
' lists, and writes the result as a merged .x file, an index .x file or a PNG morph target; it
' also batch-converts other 3D formats through the TorlaBex form. Every .x reader uses the same
' line scan: skip to the mesh header, take the count line, collect list lines ending ";," and
' rewrite each list's closing ";;" line so that only the final file keeps it, while face indices
' are shifted by the vertices already read. The collected string collections go either to a
' StreamWriter that emits a fixed header, an identity frame and the mesh blocks, or to
' ExtractMorphTarget, which parses them into arrays on the form before calling ExportMorph. The
' batch routines load each file into the form, branch on whether the current mesh name contains
' "Mesh" or "3d", write their output, then delete the loaded object and advance the shared
' progress bar.
Option Explicit On
Imports System.IO

Module mergeDxFiles
    ''' <summary>
    ''' Interactive merge: asks for several .x files, gathers their lists into four string
    ''' collections in selection order, then asks for an output path and writes one mesh. Nothing is
    ''' written if either dialog is cancelled, and the input files are only read.
    ''' </summary>
    Sub mergeDx()
        Sellaza.Tools.Ui.MsgBox.Show("Pick source files to merge.", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
        My.Forms.TorlaBex.lfile.FileName = "" ' User selected file name.
        My.Forms.TorlaBex.lfile.Filter = "Mesh Files(*.x)|*.x"
        ' lfile is shared by the routines in this module, so its name and filter are reset before
        ' each use; Multiselect set True here also stays set for later dialogs that do not set it
        ' themselves.
        My.Forms.TorlaBex.lfile.Multiselect = True
        If My.Forms.TorlaBex.lfile.ShowDialog = DialogResult.OK Then
            ' FileCount is compared with counter so that only the last selected file keeps its
            ' lists' closing ";;" lines.
            Dim FileCount As Integer = My.Forms.TorlaBex.lfile.FileNames.Length
            Dim TotalVerts As Integer = 0
            Dim TotalNormals As Integer = 0
            Dim TotalFaces As Integer = 0
            Dim vTotal As Integer
            Dim vColl As New Collection
            Dim fColl As New Collection
            Dim nColl As New Collection
            Dim uvColl As New Collection
            ' Running sum of the vertex counts of files already read, added to every face index.
            ' Example: files with 4 and 6 vertices get offsets 0 and 4, so the second file's face
            ' 0,1,2 becomes 4,5,6.
            Dim FaceOffsetCount As Integer = 0
            Dim Vertoffset As Integer = 0
            Dim Normaloffset As Integer = 0
            ' One-based position of the file being read; it equals FileCount only while the last
            ' file is processed.
            Dim counter As Object = 1
            For Each Dxs In My.Forms.TorlaBex.lfile.FileNames
                Dim DxFile As IO.StreamReader = My.Computer.FileSystem.OpenTextFileReader(Dxs)
                Dim vert As String
                Dim face As String
                ' Skips header and frame lines until a mesh block opens with one of the two
                ' accepted header lines; the comparison is exact, so other spacing or another mesh
                ' name does not match.
                Do
                    vert = DxFile.ReadLine
                Loop Until vert = "Mesh Plane {" Or vert = "Mesh OBJ {"
                ' The line after the mesh header is the vertex count, such as "8;"; splitting on
                ' ";" leaves "8" in words(0), which is converted implicitly when added to the
                ' totals.
                vert = DxFile.ReadLine
                Dim words() As String = vert.Split(";")
                TotalVerts += words(0)
                vTotal = words(0)
                vert = DxFile.ReadLine

                ' Every vertex line except the last ends with ";,", so this loop collects all but
                ' the list's closing line, which is left in vert for the check below.
                Do While vert.Contains(";,")
                    vColl.Add(vert)
                    vert = DxFile.ReadLine
                Loop
                ' The closing line ends with ";;". On the last file it is kept to end the merged
                ' list; on earlier files the semicolons are trimmed and ";," appended, so
                ' "1.0;2.0;0.0;;" becomes "1.0;2.0;0.0;," and the next file's vertices continue
                ' the same list.
                If vert.Contains(";;") Then
                    If counter = FileCount Then
                        vColl.Add(vert)
                    Else
                        vert = vert.TrimEnd(";")
                        vert = vert + ";,"
                        vColl.Add(vert)
                    End If
                End If
                ' The line after the vertex list is this file's face count, summed into
                ' TotalFaces.
                vert = DxFile.ReadLine
                words = vert.Split(";")
                TotalFaces += words(0)
                face = DxFile.ReadLine
                ' Face lines are taken to start with "3;" and hold three indices. Substring(2)
                ' drops "3;", the second Substring drops the two trailing characters, and each
                ' index is shifted by FaceOffsetCount; with offset 4, "3;0,1,2;," becomes
                ' "3;4,5,6;,".
                Do While face.Contains(";,")
                    vert = face.Substring(2, face.Length - 2)
                    vert = vert.Substring(0, vert.Length - 2)
                    words = vert.Split(",")
                    ' Because + binds tighter than &, each index string is converted and added
                    ' numerically to the offset before the pieces are concatenated.
                    vert = "3;" & words(0) + FaceOffsetCount & "," & words(1) + FaceOffsetCount & "," & words(2) + FaceOffsetCount & ";,"
                    fColl.Add(vert)
                    face = DxFile.ReadLine
                Loop
                ' The closing face line is rebuilt with the same offset; only the last file's
                ' keeps ";;", earlier files end in ";," so the merged face list continues.
                If face.Contains(";;") Then
                    If counter = FileCount Then
                        vert = face.Substring(2, face.Length - 2)
                        vert = vert.Substring(0, vert.Length - 2)
                        words = vert.Split(",")
                        vert = "3;" & words(0) + FaceOffsetCount & "," & words(1) + FaceOffsetCount & "," & words(2) + FaceOffsetCount & ";;"
                        fColl.Add(vert)
                    Else
                        vert = face.Substring(2, face.Length - 2)
                        vert = vert.Substring(0, vert.Length - 2)
                        words = vert.Split(",")
                        vert = "3;" & words(0) + FaceOffsetCount & "," & words(1) + FaceOffsetCount & "," & words(2) + FaceOffsetCount & ";,"
                        fColl.Add(vert)
                    End If
                End If
                ' Passes over the mesh's remaining lines up to the normals block.
                Do
                    vert = DxFile.ReadLine
                Loop Until vert = "MeshNormals {"
                ' The normal count line follows the block header and is summed into TotalNormals.
                vert = DxFile.ReadLine
                words = vert.Split(";")
                TotalNormals += words(0)
                face = DxFile.ReadLine

                ' Normals use the same ";," and ";;" rule as vertices and are not renumbered.
                Do While face.Contains(";,")
                    nColl.Add(face)
                    face = DxFile.ReadLine
                Loop
                If face.Contains(";;") Then
                    If counter = FileCount Then
                        nColl.Add(face)
                    Else
                        face = face.TrimEnd(";")
                        face = face + ";,"
                        nColl.Add(face)
                    End If
                End If

                ' This scan also passes over the input's own normal face list, which is not kept;
                ' the output reuses the vertex face list for normals instead.
                Do
                    vert = DxFile.ReadLine
                Loop Until vert = "MeshTextureCoords {"
                ' The texture-coordinate count line is read and discarded; the output writes
                ' TotalVerts as the UV count, one pair per vertex.
                vert = DxFile.ReadLine
                face = DxFile.ReadLine
                Do While face.Contains(";,")
                    uvColl.Add(face)
                    face = DxFile.ReadLine
                Loop
                If face.Contains(";;") Then
                    If counter = FileCount Then
                        uvColl.Add(face)
                    Else
                        face = face.TrimEnd(";")
                        face = face + ";,"
                        uvColl.Add(face)
                    End If
                End If
                DxFile.Close()
                ' Advances the offset only after the file is fully read, so the next file's faces
                ' point past this file's vertices.
                FaceOffsetCount += vTotal
                counter += 1
            Next
            Sellaza.Tools.Ui.MsgBox.Show("Choose merged filena", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            My.Forms.TorlaBex.sfile.Filter = "DirectX files(*.x)|*.x" ' Create initial export file filter.
            My.Forms.TorlaBex.sfile.FileName = "" ' User selected file name.
            If My.Forms.TorlaBex.sfile.ShowDialog = DialogResult.OK Then
                ' The existing file is deleted because the writer below opens in append mode; with
                ' no file present, append creates a new one holding only this run's output.
                If My.Computer.FileSystem.FileExists(My.Forms.TorlaBex.sfile.FileName.ToString) Then
                    My.Computer.FileSystem.DeleteFile(My.Forms.TorlaBex.sfile.FileName.ToString)
                End If
                Dim DxFile As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(My.Forms.TorlaBex.sfile.FileName.ToString, True, System.Text.Encoding.ASCII)
                ' Standard text .x signature: format version 0302, text encoding, 32-bit floats.
                DxFile.WriteLine("xof 0302txt 0032")
                DxFile.WriteLine("Header {")
                DxFile.WriteLine("1;")
                DxFile.WriteLine("0;")
                DxFile.WriteLine("1;")
                DxFile.WriteLine("}")
                ' A single frame with an identity matrix wraps the mesh, so merged vertices are
                ' written without any transform.
                DxFile.WriteLine("Frame Plane {")
                DxFile.WriteLine("FrameTransformMatrix {")
                DxFile.WriteLine("1.0,0.0,0.0,0.0,")
                DxFile.WriteLine("0.0,1.0,0.0,0.0,")
                DxFile.WriteLine("0.0,0.0,1.0,0.0,")
                DxFile.WriteLine("0.0,0.0,0.0,1.0;;")
                DxFile.WriteLine("}")
                DxFile.WriteLine("Mesh Plane {")
                ' Counts come from the summed count lines, not from the collection sizes, so they
                ' agree with the lists only when each input's count lines match its own lists.
                DxFile.WriteLine(TotalVerts & "; // Amount of vertices, followed by vertex list")
                For Each vop As String In vColl
                    DxFile.WriteLine(vop)
                Next
                DxFile.WriteLine(TotalFaces & "; // Amount of faces, followed by face list")

                For Each fop As String In fColl
                    DxFile.WriteLine(fop)
                Next
                ' All collected normals are written under the summed normal count, followed by the
                ' normal face list.
                DxFile.WriteLine("MeshNormals {")
                DxFile.WriteLine(TotalNormals & "; // Amount of vertex normals")
                For Each nop As String In nColl
                    DxFile.WriteLine(nop)
                Next
                ' The vertex face list is written again as the normal face list, so each face's
                ' normal indices equal its vertex indices.
                DxFile.WriteLine(TotalFaces & "; // Amount of faces, followed by face list")
                For Each fop As String In fColl
                    DxFile.WriteLine(fop)
                Next
                ' Closes MeshNormals; the two braces after the UV block close the mesh and then
                ' the frame.
                DxFile.WriteLine("}")
                DxFile.WriteLine("MeshTextureCoords {")
                DxFile.WriteLine(TotalVerts & "; // Amount of uv pairs")
                For Each uvp As String In uvColl
                    DxFile.WriteLine(uvp)
                Next
                DxFile.WriteLine("}")
                DxFile.WriteLine("}")
                DxFile.WriteLine("}")
                DxFile.Close()

            End If

        End If
    End Sub

    ''' <summary>
    ''' Non-interactive merge of the given .x files into outfilename. Unlike mergeDx it reads each
    ''' input's normal face list too and shifts it by the normals already read, so normal indices
    ''' keep pointing at their own file's normals. NotifyPB, True by default, passes the written
    ''' path to PBAutomation.AutoAddContentFromLocalNodeW afterwards.
    ''' </summary>
    Sub ExportMergeAllDx(ByVal outfilename As String, inputfilenames() As String, Optional ByVal NotifyPB As Boolean = True)
        Dim FileCount As Integer = inputfilenames.Length
        Dim TotalVerts As Integer = 0
        Dim TotalNormals As Integer = 0
        Dim TotalFaces As Integer = 0
        Dim TotalNormalFaces As Integer = 0
        Dim vTotal As Integer
        Dim vColl As New Collection
        Dim fColl As New Collection
        Dim nColl As New Collection
        Dim nColl_Faces As New Collection
        Dim uvColl As New Collection
        Dim FaceOffsetCount As Integer = 0
        Dim Vertoffset As Integer = 0
        Dim Normaloffset As Integer = 0
        ' Running sum of normal counts of files already read, playing the role for normal faces
        ' that FaceOffsetCount plays for vertex faces. Example: files with 24 and 8 normals get
        ' offsets 0 and 24.
        Dim normalFaceOffset As Integer = 0
        Dim nTotal As Integer = 0
        Dim counter As Object = 1
        For Each Dxs In inputfilenames
            Dim DxFile As IO.StreamReader = My.Computer.FileSystem.OpenTextFileReader(Dxs)
            Dim vert As String
            Dim face As String
            Do
                vert = DxFile.ReadLine
            Loop Until vert = "Mesh Plane {" Or vert = "Mesh OBJ {"
            vert = DxFile.ReadLine
            Dim words() As String = vert.Split(";")
            TotalVerts += words(0)
            vTotal = words(0)
            vert = DxFile.ReadLine

            Do While vert.Contains(";,")
                vColl.Add(vert)
                vert = DxFile.ReadLine
            Loop
            If vert.Contains(";;") Then
                If counter = FileCount Then
                    vColl.Add(vert)
                Else
                    vert = vert.TrimEnd(";")
                    vert = vert + ";,"
                    vColl.Add(vert)
                End If
            End If
            vert = DxFile.ReadLine
            words = vert.Split(";")
            TotalFaces += words(0)
            face = DxFile.ReadLine
            Do While face.Contains(";,")
                vert = face.Substring(2, face.Length - 2)
                vert = vert.Substring(0, vert.Length - 2)
                words = vert.Split(",")
                ' Vertex faces are shifted exactly as in mergeDx, by the vertices of earlier
                ' files.
                vert = "3;" & words(0) + FaceOffsetCount & "," & words(1) + FaceOffsetCount & "," & words(2) + FaceOffsetCount & ";,"
                fColl.Add(vert)
                face = DxFile.ReadLine
            Loop
            If face.Contains(";;") Then
                If counter = FileCount Then
                    vert = face.Substring(2, face.Length - 2)
                    vert = vert.Substring(0, vert.Length - 2)
                    words = vert.Split(",")
                    vert = "3;" & words(0) + FaceOffsetCount & "," & words(1) + FaceOffsetCount & "," & words(2) + FaceOffsetCount & ";;"
                    fColl.Add(vert)

                Else
                    vert = face.Substring(2, face.Length - 2)
                    vert = vert.Substring(0, vert.Length - 2)
                    words = vert.Split(",")
                    vert = "3;" & words(0) + FaceOffsetCount & "," & words(1) + FaceOffsetCount & "," & words(2) + FaceOffsetCount & ";,"
                    fColl.Add(vert)


                End If
            End If
            Do
                vert = DxFile.ReadLine
            Loop Until vert = "MeshNormals {"
            vert = DxFile.ReadLine
            words = vert.Split(";")
            TotalNormals += words(0)
            ' nTotal keeps this file's normal count so normalFaceOffset can advance once the file
            ' is done.
            nTotal = words(0)
            face = DxFile.ReadLine

            Do While face.Contains(";,")
                nColl.Add(face)
                face = DxFile.ReadLine
            Loop
            If face.Contains(";;") Then
                If counter = FileCount Then
                    nColl.Add(face)
                Else
                    face = face.TrimEnd(";")
                    face = face + ";,"
                    nColl.Add(face)
                End If
            End If
            ' After the normals' closing line comes this file's normal face count, summed
            ' separately from TotalFaces.
            vert = DxFile.ReadLine
            words = vert.Split(";")
            TotalNormalFaces += words(0)
            face = DxFile.ReadLine
            ' Normal faces are rebuilt like vertex faces but shifted by normalFaceOffset; with
            ' offset 24, "3;0,1,2;," becomes "3;24,25,26;,".
            Do While face.Contains(";,")
                vert = face.Substring(2, face.Length - 2)
                vert = vert.Substring(0, vert.Length - 2)
                words = vert.Split(",")
                vert = "3;" & words(0) + normalFaceOffset & "," & words(1) + normalFaceOffset & "," & words(2) + normalFaceOffset & ";,"
                nColl_Faces.Add(vert)
                face = DxFile.ReadLine
            Loop
            ' Only the last file's closing normal face line keeps ";;".
            If face.Contains(";;") Then
                If counter = FileCount Then
                    vert = face.Substring(2, face.Length - 2)
                    vert = vert.Substring(0, vert.Length - 2)
                    words = vert.Split(",")
                    vert = "3;" & words(0) + normalFaceOffset & "," & words(1) + normalFaceOffset & "," & words(2) + normalFaceOffset & ";;"
                    nColl_Faces.Add(vert)
                Else
                    vert = face.Substring(2, face.Length - 2)
                    vert = vert.Substring(0, vert.Length - 2)
                    words = vert.Split(",")
                    vert = "3;" & words(0) + normalFaceOffset & "," & words(1) + normalFaceOffset & "," & words(2) + normalFaceOffset & ";,"
                    nColl_Faces.Add(vert)
                End If
            End If

            ' The scan to the texture block passes over the closing brace of the input's
            ' MeshNormals.
            Do
                vert = DxFile.ReadLine
            Loop Until vert = "MeshTextureCoords {"
            vert = DxFile.ReadLine
            face = DxFile.ReadLine
            Do While face.Contains(";,")
                uvColl.Add(face)
                face = DxFile.ReadLine
            Loop
            If face.Contains(";;") Then
                If counter = FileCount Then
                    uvColl.Add(face)
                Else
                    face = face.TrimEnd(";")
                    face = face + ";,"
                    uvColl.Add(face)
                End If
            End If
            DxFile.Close()
            ' Both offsets advance after the file is closed, so the next file's vertex and normal
            ' faces are numbered past this file's data.
            FaceOffsetCount += vTotal
            normalFaceOffset += nTotal
            counter += 1
        Next
        ' The existing output is removed first because the writer appends.
        If My.Computer.FileSystem.FileExists(outfilename) Then
            My.Computer.FileSystem.DeleteFile(outfilename)
        End If
        Dim DxFile2 As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(outfilename, True, System.Text.Encoding.ASCII)
        DxFile2.WriteLine("xof 0302txt 0032")
        DxFile2.WriteLine("Header {")
        DxFile2.WriteLine("1;")
        DxFile2.WriteLine("0;")
        DxFile2.WriteLine("1;")
        DxFile2.WriteLine("}")
        DxFile2.WriteLine("Frame Plane {")
        DxFile2.WriteLine("FrameTransformMatrix {")
        DxFile2.WriteLine("1.0,0.0,0.0,0.0,")
        DxFile2.WriteLine("0.0,1.0,0.0,0.0,")
        DxFile2.WriteLine("0.0,0.0,1.0,0.0,")
        DxFile2.WriteLine("0.0,0.0,0.0,1.0;;")
        DxFile2.WriteLine("}")
        DxFile2.WriteLine("Mesh Plane {")
        DxFile2.WriteLine(TotalVerts & "; // Amount of vertices, followed by vertex list")
        For Each vop As String In vColl
            DxFile2.WriteLine(vop)
        Next
        DxFile2.WriteLine(TotalFaces & "; // Amount of faces, followed by face list")
        For Each fop As String In fColl
            DxFile2.WriteLine(fop)
        Next
        DxFile2.WriteLine("MeshNormals {")
        DxFile2.WriteLine(TotalNormals & "; // Amount of vertex normals")
        For Each nop As String In nColl
            DxFile2.WriteLine(nop)
        Next
        ' Unlike mergeDx, the normal face list written here is the offset one built from the
        ' inputs' normal faces.
        DxFile2.WriteLine(TotalNormalFaces & "; // Amount of faces, followed by face list")
        For Each fop As String In nColl_Faces
            DxFile2.WriteLine(fop)
        Next
        DxFile2.WriteLine("}")
        DxFile2.WriteLine("MeshTextureCoords {")
        DxFile2.WriteLine(TotalVerts & "; // Amount of uv pairs")
        For Each uvp As String In uvColl
            DxFile2.WriteLine(uvp)
        Next
        DxFile2.WriteLine("}")
        DxFile2.WriteLine("}")
        DxFile2.WriteLine("}")
        DxFile2.Close()
        ' Registration of the output happens only after the writer is closed, so the file is
        ' complete when it is passed on.
        If NotifyPB Then
            PBAutomation.AutoAddContentFromLocalNodeW(outfilename)
        End If

    End Sub
    ''' <summary>
    ''' Reads .x files like mergeDx but writes an index mesh: each vertex position is replaced by
    ''' its vertex number, every normal faces -Z, and faces and UVs are kept. The real positions,
    ''' normals and UVs go to a PNG morph target beside the .x file, and both files are passed to
    ''' PBAutomation. Multiselect is not set here, so the dialog keeps whatever an earlier routine
    ''' left.
    ''' </summary>
    Sub convertDxToIndexFile()
        My.Forms.TorlaBex.lfile.Filter = "Mesh Files(*.x)|*.x" ' Create initial Import file filter.
        My.Forms.TorlaBex.lfile.FileName = "" ' User selected file name.
        If My.Forms.TorlaBex.lfile.ShowDialog = DialogResult.OK Then
            ' highGres adds an axis-swapping frame around the output; isOldGmax records that a
            ' file carried the exporter marker line checked below.
            Dim highGres As Boolean = False
            Dim isOldGmax As Boolean = False
            Dim FileCount As Integer = My.Forms.TorlaBex.lfile.FileNames.Length
            Dim TotalVerts As Integer = 0
            Dim TotalFaces As Integer = 0
            Dim vTotal As Integer
            Dim vColl As New Collection
            Dim fColl As New Collection
            Dim nColl As New Collection
            Dim uvColl As New Collection
            Dim FaceOffsetCount As Integer = 0
            Dim Vertoffset As Integer = 0
            Dim Normaloffset As Integer = 0
            Dim counter As Object = 1
            For Each Dxs In My.Forms.TorlaBex.lfile.FileNames
                Dim DxFile As IO.StreamReader = My.Computer.FileSystem.OpenTextFileReader(Dxs)
                Dim vert As String = ""
                Dim face As String
                Do
                    vert = DxFile.ReadLine
                    ' The marker is searched only in lines before the mesh header.
                    If vert.Contains("Gmax Exporter V2") Then isOldGmax = True
                Loop Until vert = "Mesh Plane {" Or vert = "Mesh OBJ {"
                ' A "Mesh OBJ {" header turns highGres on for this and all later files.
                If vert = "Mesh OBJ {" Then highGres = True


                ' isOldGmax is never reset between files, so once any file carries the marker this
                ' clears highGres for that file and every later one; the final value is True only
                ' when some file opened with "Mesh OBJ {" and no file carried the marker.
                If isOldGmax Then highGres = False

                vert = DxFile.ReadLine
                Dim words() As String = vert.Split(";")
                TotalVerts += words(0)
                vTotal = words(0)
                vert = DxFile.ReadLine

                Do While vert.Contains(";,")
                    vColl.Add(vert)
                    vert = DxFile.ReadLine
                Loop
                If vert.Contains(";;") Then
                    If counter = FileCount Then
                        vColl.Add(vert)
                    Else
                        vert = vert.TrimEnd(";")
                        vert = vert + ";,"
                        vColl.Add(vert)
                    End If
                End If
                vert = DxFile.ReadLine
                words = vert.Split(";")
                TotalFaces += words(0)
                face = DxFile.ReadLine
                Do While face.Contains(";,")
                    vert = face.Substring(2, face.Length - 2)
                    vert = vert.Substring(0, vert.Length - 2)
                    words = vert.Split(",")
                    vert = "3;" & words(0) + FaceOffsetCount & "," & words(1) + FaceOffsetCount & "," & words(2) + FaceOffsetCount & ";,"
                    fColl.Add(vert)
                    face = DxFile.ReadLine
                Loop
                If face.Contains(";;") Then
                    If counter = FileCount Then
                        vert = face.Substring(2, face.Length - 2)
                        vert = vert.Substring(0, vert.Length - 2)
                        words = vert.Split(",")
                        vert = "3;" & words(0) + FaceOffsetCount & "," & words(1) + FaceOffsetCount & "," & words(2) + FaceOffsetCount & ";;"
                        fColl.Add(vert)

                    Else
                        vert = face.Substring(2, face.Length - 2)
                        vert = vert.Substring(0, vert.Length - 2)
                        words = vert.Split(",")
                        vert = "3;" & words(0) + FaceOffsetCount & "," & words(1) + FaceOffsetCount & "," & words(2) + FaceOffsetCount & ";,"
                        fColl.Add(vert)


                    End If
                End If
                Do
                    vert = DxFile.ReadLine
                Loop Until vert = "MeshNormals {"


                ' The normal count line is skipped; normals are still collected for the PNG, but
                ' the .x output writes one generated normal per vertex.
                vert = DxFile.ReadLine
                face = DxFile.ReadLine

                Do While face.Contains(";,")
                    nColl.Add(face)
                    face = DxFile.ReadLine
                Loop
                If face.Contains(";;") Then
                    If counter = FileCount Then
                        nColl.Add(face)
                    Else
                        face = face.TrimEnd(";")
                        face = face + ";,"
                        nColl.Add(face)
                    End If
                End If
                Do
                    vert = DxFile.ReadLine
                Loop Until vert = "MeshTextureCoords {"
                vert = DxFile.ReadLine
                face = DxFile.ReadLine
                Do While face.Contains(";,")
                    uvColl.Add(face)
                    face = DxFile.ReadLine
                Loop
                If face.Contains(";;") Then
                    If counter = FileCount Then
                        uvColl.Add(face)
                    Else
                        face = face.TrimEnd(";")
                        face = face + ";,"
                        uvColl.Add(face)
                    End If
                End If
                DxFile.Close()
                ' Only vertex faces are offset here; normals in the output are generated, so no
                ' normal offset is kept.
                FaceOffsetCount += vTotal
                counter += 1
            Next
            My.Forms.TorlaBex.sfile.Filter = "DirectX files(*.x)|*.x" ' Create initial export file filter.
            My.Forms.TorlaBex.sfile.FileName = "" ' User selected file name.
            If My.Forms.TorlaBex.sfile.ShowDialog = DialogResult.OK Then
                If My.Computer.FileSystem.FileExists(My.Forms.TorlaBex.sfile.FileName.ToString) Then
                    My.Computer.FileSystem.DeleteFile(My.Forms.TorlaBex.sfile.FileName.ToString)
                End If
                Dim DxFile As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(My.Forms.TorlaBex.sfile.FileName.ToString, True, System.Text.Encoding.ASCII)
                DxFile.WriteLine("xof 0302txt 0032")
                DxFile.WriteLine("Header {")
                DxFile.WriteLine("1;")
                DxFile.WriteLine("0;")
                DxFile.WriteLine("1;")
                DxFile.WriteLine("}")
                ' Outer frame whose matrix swaps the Y and Z axes; it stays open around Frame
                ' Plane and is closed by the extra brace written after the mesh.
                If highGres Then
                    DxFile.WriteLine("Frame Rotate {")
                    DxFile.WriteLine("FrameTransformMatrix {")
                    DxFile.WriteLine("1.0, 0.0, 0.0, 0.0,")
                    DxFile.WriteLine("0.0, 0.0, 1.0, 0.0,")
                    DxFile.WriteLine("0.0, 1.0, 0.0, 0.0,")
                    DxFile.WriteLine("0.0, 0.0, 0.0, 1.0;;")
                    DxFile.WriteLine("} // Unit conversion to Pandoras Box")
                End If
                DxFile.WriteLine("Frame Plane {")
                DxFile.WriteLine("FrameTransformMatrix {")
                DxFile.WriteLine("1.0,0.0,0.0,0.0,")
                DxFile.WriteLine("0.0,1.0,0.0,0.0,")
                DxFile.WriteLine("0.0,0.0,1.0,0.0,")
                DxFile.WriteLine("0.0,0.0,0.0,1.0;;")
                DxFile.WriteLine("}")
                DxFile.WriteLine("Mesh Plane {")
                ' The vertex count stays the real total; only the coordinates are replaced.
                DxFile.WriteLine(TotalVerts & "; // Amount of vertices, followed by vertex list")
                Dim vcounter As Integer = 0
                For Each vop As String In vColl
                    ' Each vertex gets its own number as x, with y and z zero, formatted with
                    ' InvariantCulture so the decimal separator is always ".". For three vertices:
                    ' "0.00000;0.00000;0.00000;,", "1.00000;0.00000;0.00000;," and
                    ' "2.00000;0.00000;0.00000;;"; only the entry at TotalVerts - 1 gets ";;".
                    If vcounter < TotalVerts - 1 Then
                        vop = vcounter.ToString("0.00000", System.Globalization.CultureInfo.InvariantCulture) & ";" & "0.00000" & ";" & "0.00000" & ";" & ",".ToString
                    Else
                        vop = vcounter.ToString("0.00000", System.Globalization.CultureInfo.InvariantCulture) & ";" & "0.00000" & ";" & "0.00000" & ";" & ";".ToString
                    End If
                    vcounter += 1
                    DxFile.WriteLine(vop)
                Next
                DxFile.WriteLine(TotalFaces & "; // Amount of faces, followed by face list")
                For Each fop As String In fColl
                    DxFile.WriteLine(fop)
                Next
                DxFile.WriteLine("MeshNormals {")
                ' One normal line per collected vertex, each (0, 0, -1), the last ending ";;"; the
                ' count line uses TotalVerts, which agrees with vColl.Count when the inputs' count
                ' lines match their lists.
                DxFile.WriteLine(TotalVerts & "; // Amount of vertex normals")
                For i = 1 To vColl.Count
                    If i = vColl.Count Then
                        DxFile.WriteLine("0.0;0.0;-1.0;;")
                    Else
                        DxFile.WriteLine("0.0;0.0;-1.0;,")
                    End If
                Next
                ' As in mergeDx, the vertex face list doubles as the normal face list.
                DxFile.WriteLine(TotalFaces & "; // Amount of faces, followed by face list")
                For Each fop As String In fColl
                    DxFile.WriteLine(fop)
                Next
                DxFile.WriteLine("}")
                DxFile.WriteLine("MeshTextureCoords {")
                DxFile.WriteLine(TotalVerts & "; // Amount of uv pairs")
                For Each uvp As String In uvColl
                    DxFile.WriteLine(uvp)
                Next
                DxFile.WriteLine("}")
                DxFile.WriteLine("}")
                DxFile.WriteLine("}")
                ' Closes the extra rotation frame opened when highGres is set.
                If highGres Then DxFile.WriteLine("}")
                DxFile.Close()
                Dim baseName As String
                Dim exportDir As String
                ' Any failure while building or registering the PNG is shown to the user; the .x
                ' file is still added to content below.
                Try
                    ' The PNG takes the .x file's base name and folder, so "bridge.x" produces
                    ' "bridge.png" next to it.
                    baseName = System.IO.Path.GetFileNameWithoutExtension(My.Forms.TorlaBex.sfile.FileName)
                    exportDir = System.IO.Path.GetDirectoryName(My.Forms.TorlaBex.sfile.FileName)
                    ' Assigning to vop in the loop above did not change vColl, so the PNG is built
                    ' from the original vertex positions, not the index values written to the .x
                    ' file.
                    ExtractMorphTarget(TotalVerts, vColl, nColl, uvColl, exportDir & "\" & baseName & ".png")
                    PBAutomation.AutoAddContentFromLocalNodeW(exportDir & "\" & baseName & ".png")
                Catch ex As Exception
                    Sellaza.Tools.Ui.MsgBox.Show("Morph target PNG could not be created: " & ex.Message, Nothing, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                End Try
                System.Threading.Thread.Sleep(10)
                PBAutomation.AutoAddContentFromLocalNodeW(My.Forms.TorlaBex.sfile.FileName.ToString)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Parses the collected vertex, normal and UV lines into arrays, stores them on the TorlaBex
    ''' form as DxPoints, DxNormals and DxUVs, then calls ExportMorph with Filename and True; all
    ''' three are set before ExportMorph runs. The collections are only read here, although they are
    ''' passed ByRef.
    ''' </summary>
    Sub ExtractMorphTarget(ByVal TotalVertexCount As Integer, ByRef VertexCol As Collection, ByRef NormalCol As Collection, ByRef uvcol As Collection, ByVal Filename As String)
        ' Point and UV arrays have upper bound TotalVertexCount + 1, so they hold two slots more
        ' than the vertex count; slots past the last parsed line keep their default values. The
        ' normal array is sized exactly to the normal count.
        Dim ThisPointArray(TotalVertexCount + 1) As TorlaBex.XYZVector
        Dim ThisNormalArray(NormalCol.Count - 1) As TorlaBex.XYZVector
        Dim ThisUVArray(TotalVertexCount + 1) As TorlaBex.UVList
        Dim cnt As Integer = 0
        For Each v As String In VertexCol
            Dim words() As String = v.Split(";")
            Dim PointP As TorlaBex.XYZVector
            ' Each line is split on ";" and the first three fields converted implicitly, so
            ' "1.5;2.0;0.0;," gives x 1.5, y 2.0, z 0.0 and the trailing empty fields are ignored.
            PointP.x = words(0)
            PointP.y = words(1)
            PointP.z = words(2)
            ThisPointArray(cnt) = PointP
            cnt += 1
        Next
        ' The form's point array is replaced as a whole before normals are parsed.
        My.Forms.TorlaBex.DxPoints = ThisPointArray

        cnt = 0
        For Each v As String In NormalCol
            Dim words() As String = v.Split(";")
            Dim PointP As TorlaBex.XYZVector
            PointP.x = words(0)
            PointP.y = words(1)
            PointP.z = words(2)
            ThisNormalArray(cnt) = PointP
            cnt += 1
        Next
        My.Forms.TorlaBex.DxNormals = ThisNormalArray

        'generate uv array

        cnt = 0
        For Each v As String In uvcol
            Dim words() As String = v.Split(";")
            Dim PointP As TorlaBex.UVList
            ' GetValue returns Object, converted on assignment; a line "0.25;0.75;," gives u 0.25
            ' and v 0.75.
            PointP.u = words.GetValue(0)
            PointP.v = words.GetValue(1)
            ThisUVArray(cnt) = PointP
            cnt += 1
        Next
        My.Forms.TorlaBex.DxUVs = ThisUVArray
        ' True is passed as ExportMorph's second argument, as in the 3d-warp path of the batch
        ' routine.
        ExportMorph(Filename, True)

    End Sub
    ''' <summary>
    ''' Reads .x files with the same scan and offsets as mergeDx, but writes nothing in .x form:
    ''' only the vertex, normal and UV collections are passed to ExtractMorphTarget for a PNG chosen
    ''' in a save dialog, which is then passed to PBAutomation.
    ''' </summary>
    Sub convertDxToMorphTargetFile()
        My.Forms.TorlaBex.lfile.FileName = "" ' User selected file name.
        My.Forms.TorlaBex.lfile.Filter = "Mesh Files(*.x)|*.x" ' Create initial export directory filter.
        If My.Forms.TorlaBex.lfile.ShowDialog = DialogResult.OK Then
            Dim FileCount As Integer = My.Forms.TorlaBex.lfile.FileNames.Length
            Dim TotalVerts As Integer = 0
            Dim TotalNormals As Integer = 0
            Dim TotalFaces As Integer = 0
            Dim vTotal As Integer
            Dim vColl As New Collection
            Dim fColl As New Collection
            Dim nColl As New Collection
            Dim uvColl As New Collection
            Dim FaceOffsetCount As Integer = 0
            Dim Vertoffset As Integer = 0
            Dim Normaloffset As Integer = 0
            Dim counter As Object = 1
            For Each Dxs In My.Forms.TorlaBex.lfile.FileNames
                Dim DxFile As IO.StreamReader = My.Computer.FileSystem.OpenTextFileReader(Dxs)
                Dim vert As String
                Dim face As String
                Do
                    vert = DxFile.ReadLine
                Loop Until vert = "Mesh Plane {" Or vert = "Mesh OBJ {"
                vert = DxFile.ReadLine
                Dim words() As String = vert.Split(";")
                ' The summed vertex count becomes ExtractMorphTarget's TotalVertexCount, which
                ' sizes its point and UV arrays.
                TotalVerts += words(0)
                vTotal = words(0)
                vert = DxFile.ReadLine

                'vertex section 
                Do While vert.Contains(";,")
                    vColl.Add(vert)
                    vert = DxFile.ReadLine
                Loop
                'Since the merge of 2 or more files the end of the vertexField needs need to close properly
                If vert.Contains(";;") Then
                    If counter = FileCount Then
                        vColl.Add(vert)
                    Else
                        vert = vert.TrimEnd(";")
                        vert = vert + ";,"
                        vColl.Add(vert)
                    End If
                End If

                vert = DxFile.ReadLine
                words = vert.Split(";")
                TotalFaces += words(0)
                face = DxFile.ReadLine
                'for face to load properly it has to be offset.
                Do While face.Contains(";,")
                    ' With FaceOffsetCount 10, "3;0,1,2;," becomes "3;10,11,12;,".
                    vert = face.Substring(2, face.Length - 2)
                    vert = vert.Substring(0, vert.Length - 2)
                    words = vert.Split(",")
                    vert = "3;" & words(0) + FaceOffsetCount & "," & words(1) + FaceOffsetCount & "," & words(2) + FaceOffsetCount & ";,"
                    fColl.Add(vert)
                    face = DxFile.ReadLine
                Loop
                'since merge of files, need to close fields properly
                If face.Contains(";;") Then
                    If counter = FileCount Then
                        vert = face.Substring(2, face.Length - 2)
                        vert = vert.Substring(0, vert.Length - 2)
                        words = vert.Split(",")
                        vert = "3;" & words(0) + FaceOffsetCount & "," & words(1) + FaceOffsetCount & "," & words(2) + FaceOffsetCount & ";;"
                        fColl.Add(vert)

                    Else
                        vert = face.Substring(2, face.Length - 2)
                        vert = vert.Substring(0, vert.Length - 2)
                        words = vert.Split(",")
                        vert = "3;" & words(0) + FaceOffsetCount & "," & words(1) + FaceOffsetCount & "," & words(2) + FaceOffsetCount & ";,"
                        fColl.Add(vert)


                    End If
                End If

                'Capture the normal information 
                Do
                    vert = DxFile.ReadLine
                Loop Until vert = "MeshNormals {"
                vert = DxFile.ReadLine
                words = vert.Split(";")
                ' The normal count is summed, but the PNG step sizes normals from the collection
                ' itself.
                TotalNormals += words(0)
                face = DxFile.ReadLine
                Do While face.Contains(";,")
                    nColl.Add(face)
                    face = DxFile.ReadLine
                Loop
                If face.Contains(";;") Then
                    If counter = FileCount Then
                        nColl.Add(face)
                    Else
                        face = face.TrimEnd(";")
                        face = face + ";,"
                        nColl.Add(face)
                    End If
                End If
                'find the uv coordinates of dx file export
                Do
                    vert = DxFile.ReadLine
                Loop Until vert = "MeshTextureCoords {"
                ' The UV count line is read and discarded; UVs are taken as listed.
                vert = DxFile.ReadLine
                face = DxFile.ReadLine
                Do While face.Contains(";,")
                    uvColl.Add(face)
                    face = DxFile.ReadLine
                Loop
                If face.Contains(";;") Then
                    If counter = FileCount Then
                        uvColl.Add(face)
                    Else
                        face = face.TrimEnd(";")
                        face = face + ";,"
                        uvColl.Add(face)
                    End If
                End If
                DxFile.Close()
                ' Each file's vertices push later files' face indices further.
                FaceOffsetCount += vTotal
                counter += 1
            Next


            My.Forms.TorlaBex.sfile.FileName = "" ' User selected file name.
            My.Forms.TorlaBex.sfile.Filter = "Morph Target File(*.png)|*.png"
            If My.Forms.TorlaBex.sfile.ShowDialog = DialogResult.OK Then
                ' An existing PNG is removed before the new one is created.
                If My.Computer.FileSystem.FileExists(My.Forms.TorlaBex.sfile.FileName.ToString) Then
                    My.Computer.FileSystem.DeleteFile(My.Forms.TorlaBex.sfile.FileName.ToString)
                End If
                ' ExtractMorphTarget receives the raw collected lines, including their ";," or
                ' ";;" endings, which its split leaves in unused fields.
                ExtractMorphTarget(TotalVerts, vColl, nColl, uvColl, My.Forms.TorlaBex.sfile.FileName)
                PBAutomation.AutoAddContentFromLocalNodeW(My.Forms.TorlaBex.sfile.FileName.ToString)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Batch-converts chosen 3D files into numbered PNG morph targets in a chosen folder, plus one
    ''' index .x file built from the first file. Each file is loaded into the TorlaBex form by
    ''' extension, handled by whether the current mesh name contains "Mesh" or "3d", then deleted
    ''' before the next file, while the progress bar tracks the count.
    ''' </summary>
    Sub Convert3DFilsToMorphTargetFile()
        Dim FileCount As Integer
        'department select files to process.
        My.Forms.TorlaBex.lfile.FileName = ""
        My.Forms.TorlaBex.lfile.Filter = "3D Files(*.3ds;*.fbx;*.x)|*.3ds;*.fbx;*.x|3D Studio Files(*.3ds)|*.3ds|FBX Files(*.fbx)|*.fbx|OBJ Files(*.obj)|*.obj|DirectX Files(*.x)|*.x"
        My.Forms.TorlaBex.lfile.Multiselect = True
        If My.Forms.TorlaBex.lfile.ShowDialog = DialogResult.OK Then
            'sets initial directory to file path.
            Dim sfilename As String
            Dim xfilename As String
            Dim MeshName As String = ""
            Dim ReferenceMeshName As String = ""
            Dim ReferencePB3dName As String = ""
            Dim cnt As Integer = 0
            ' The folder dialog starts in the directory of the first chosen file.
            My.Forms.TorlaBex.bfolder.SelectedPath = System.IO.Path.GetDirectoryName(My.Forms.TorlaBex.lfile.FileNames(0))
            If My.Forms.TorlaBex.bfolder.ShowDialog = DialogResult.OK Then
                sfilename = My.Forms.TorlaBex.bfolder.SelectedPath
                xfilename = ""
                ' sfilename is the chosen folder and xfilename its last path segment; choosing a
                ' folder named "targets" puts the PNGs inside it and "targets_index.x" in its
                ' parent folder.
                xfilename = System.IO.Path.GetFileName(sfilename)
                'Progress Bar variable Section
                Dim ratio As Double
                Dim pbValue As Double
                'shows user what model the path is processing
                MeshName = ""
                ReferenceMeshName = ""
                ReferencePB3dName = ""
                cnt = 0
                FileCount = My.Forms.TorlaBex.lfile.FileNames.Length
                General.toolbox.ProgressBar1.Show()
                'sets initial value at selected from index to convert
                General.toolbox.ProgressBar1.Value = 0
                'Scales model to convert from 3ds max unit size to Pandoras Box scale. Default maybe changed.
                Dim ScaleFactor As Double = 1
                'variables/constants for liste of model to convert to dxfiles.
                Dim ModelCol As Integer = My.Forms.TorlaBex.lfile.FileNames.Length
                Dim cModel As Integer = 0
                Dim OrderIndex As String = ""
                ' Digit count of the total file count, used to zero-pad the numbers in the PNG
                ' names.
                Dim orderdigitsCount As Integer = ModelCol.ToString.Length
                Dim NewDigitCount As Integer
                'filename of import model
                For Each ThisFile In My.Forms.TorlaBex.lfile.FileNames
                    OrderIndex = cModel.ToString
                    NewDigitCount = OrderIndex.Length
                    Dim fillDigitCount As Integer
                    ' Pads the zero-based file number to the total's digit count so names sort in
                    ' order: with 12 files, file 3 becomes "03" and file 11 stays "11"; with 9
                    ' files no padding is added.
                    If orderdigitsCount >= NewDigitCount Then fillDigitCount = orderdigitsCount - NewDigitCount
                    If fillDigitCount > 0 Then
                        Dim cDigits As String = ""
                        For i = 1 To fillDigitCount
                            cDigits += "0"
                        Next
                        OrderIndex = cDigits & cModel
                    Else
                        OrderIndex = cModel
                    End If


                    'We wil show the working files process here
                    My.Forms.TorlaBex.UpdateMeshListItem(My.Forms.TorlaBex.CurrentMeshName)
                    ' These calls run before the new file is loaded, so they receive the mesh name
                    ' current at that moment.
                    My.Forms.TorlaBex.UpdateCurrentWarpItem(My.Forms.TorlaBex.CurrentMeshName)
                    'the supported file formats should be .3ds, .fbx, .obs, .x
                    'if model is not .x
                    If System.IO.Path.GetExtension(ThisFile).ToLower = ".3ds" Then
                        ' Only the first file passes True as the third Load3ds argument; later
                        ' files pass False.
                        If cnt = 0 Then
                            My.Forms.TorlaBex.Load3ds(ThisFile, ScaleFactor, True, False, True)
                        Else
                            My.Forms.TorlaBex.Load3ds(ThisFile, ScaleFactor, False, False, True)
                        End If
                    End If
                    If System.IO.Path.GetExtension(ThisFile).ToLower = ".x" Then
                        ' .x files are loaded without a scale factor.
                        My.Forms.TorlaBex.LoadXfile(ThisFile)
                    End If
                    If System.IO.Path.GetExtension(ThisFile).ToLower = ".fbx" Then
                        If cnt = 0 Then
                            ImportFromFBXSDK(ThisFile, ScaleFactor, True, False, False, False)
                        Else
                            ImportFromFBXSDK(ThisFile, ScaleFactor, False, False, False, False)
                        End If
                    End If
                    If System.IO.Path.GetExtension(ThisFile).ToLower = ".obj" Then
                        ' .obj files go through the FBX importer with scale 1.
                        ImportFromFBXSDK(ThisFile, 1, False, False, False, False)
                    End If


                    'switches the DirectX to  mesh draw mode
                    My.Forms.TorlaBex.dmode = TorlaBex.drawmode.mesh
                    'this is the function that generatesPB3d and Dxpoints from SimpleMeshHandlerAll
                    My.Forms.TorlaBex.Invalidate()
                    ' The loaded object's name is saved so it can be deleted by DeleteObj at the
                    ' end of this iteration. The two name tests below are independent, so a name
                    ' containing both "Mesh" and "3d" runs both branches.
                    ReferenceMeshName = My.Forms.TorlaBex.CurrentMeshName
                    MeshName = System.IO.Path.GetFileNameWithoutExtension(ThisFile)
                    Dim ExportPath As String = System.IO.Path.GetDirectoryName(ThisFile)
                    'dxfilewrite sub deals with mesh only let choose index sub in measure for 3d warp options.
                    If My.Forms.TorlaBex.CurrentMeshName.Contains("Mesh") Then
                        'first load in this object need to take out the object for the first load in of the reference 3d object
                        ExportMorph(sfilename & "\" & OrderIndex & "_" & MeshName & ".png", False)


                        'generate index file
                        If cnt = 0 Then

                            ' For the first mesh, normals are cleared and points, faces and UVs
                            ' regenerated on the form before the index .x file is written.
                            My.Forms.TorlaBex.DxNormals = Nothing
                            My.Forms.TorlaBex.BypassZoomTexture = False
                            My.Forms.TorlaBex.generatePointsLocalMesh(True)
                            My.Forms.TorlaBex.generateFaces()
                            My.Forms.TorlaBex.generateUV(True)
                            ' The flag on DxFilewrite is turned on only around this generateDXFile
                            ' call and turned off right after, so it does not carry into later
                            ' calls.
                            DxFilewrite.generateIndexXFile = True ' gmax or Pandoras issue
                            ' The index file is written once, into the parent of the chosen
                            ' folder, named after that folder.
                            DxFilewrite.generateDXFile(System.IO.Directory.GetParent(sfilename).FullName & "\" & xfilename & "_index.x", False)
                            DxFilewrite.generateIndexXFile = False ' gmax or Pandoras issue
                            My.Forms.TorlaBex.BypassZoomTexture = False

                            'Reset

                            'generate the index file since the first mesh selection is the easiet way
                            'to mimic Pandoraz Box Mesh code is to change the origrow origcolumn, offsetrow
                            'and offsetcol to 0 for selecteditem first time the index selector is activiated.
                            'this replicate the pandora box warp that result in true mesh object.


                        End If
                    End If

                    If My.Forms.TorlaBex.CurrentMeshName.Contains("3d") Then
                        If cnt = 0 Then
                            ' For 3d warps, the form's points are converted before each PNG
                            ' export; the first file also writes the index .x file, passing True
                            ' as generateDXFile's second argument, with the index flag set around
                            ' both steps.
                            DxFilewrite.generateIndexXFile = True ' gmax or Pandoras issue
                            ' yes generate an index vertex array
                            My.Forms.TorlaBex.Convert3DWarpToDXPointsForMorphTarget()
                            ExportMorph(sfilename & "\" & OrderIndex & "_" & MeshName & ".png", True)
                            DxFilewrite.generateDXFile(System.IO.Directory.GetParent(sfilename).FullName & "\" & xfilename & "_index.x", True)
                            DxFilewrite.generateIndexXFile = False ' gmax or Pandoras issue
                        Else
                            'generate the normal index 3d object so we know what the total number object shall be for
                            'each vetrexs morph target. we not accounting for normals are rotation since we are
                            'interested in differences of vertices for 3d warp objects as morph targets.
                            My.Forms.TorlaBex.Convert3DWarpToDXPointsForMorphTarget()
                            ' Later 3d-warp files only produce their numbered PNG.
                            ExportMorph(sfilename & "\" & OrderIndex & "_" & MeshName & ".png", True)

                        End If
                    End If



                    'delete shape system resources
                    General.toolbox.DeleteObj(ReferenceMeshName, 0, 0, False)
                    'increment for change orderLabel indexes
                    cnt += 1
                    'Updates Progress Bar	
                    ratio = cnt / FileCount
                    ' cnt is incremented before the ratio is taken, so with 4 files the bar shows
                    ' 25 after the first and 100 after the last.
                    pbValue = ratio * 100
                    General.toolbox.ProgressBar1.Value = pbValue
                    ' Lets pending window messages, such as progress bar repaints, be handled
                    ' between files.
                    Application.DoEvents()
                    cModel += 1
                Next
                'Closes Progress dialog
                General.toolbox.ProgressBar1.Hide()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Batch-converts the chosen files into .x files written in each source's folder with the same
    ''' base name, using the same load, branch and delete steps as Convert3DFilsToMorphTargetFile
    ''' but with no folder dialog, no index file and no PNGs.
    ''' </summary>
    Sub ConvertObjectToXFiles()
        'department select files to process.
        My.Forms.TorlaBex.lfile.FileName = ""
        My.Forms.TorlaBex.lfile.Filter = "3D Files(*.3ds;*.fbx;*.x)|*.3ds;*.fbx;*.x|3D Studio Files(*.3ds)|*.3ds|FBX Files(*.fbx)|*.fbx|OBJ Files(*.obj)|*.obj|DirectX Files(*.x)|*.x"
        My.Forms.TorlaBex.lfile.Multiselect = True
        If My.Forms.TorlaBex.lfile.ShowDialog = DialogResult.OK Then

            Dim MeshName As String = ""
            Dim ReferenceMeshName As String = ""
            Dim ReferencePB3dName As String = ""
            Dim xFileName As String = ""
            Dim ExportPath As String = ""
            Dim cnt As Integer = 0
            'Progress Bar variable Section
            Dim ratio As Double
            Dim pbValue As Double
            'shows user what model the path is processing
            MeshName = ""
            ReferenceMeshName = ""
            ReferencePB3dName = ""
            cnt = 0
            ' Total file count, the divisor for the progress bar.
            Dim cImporter As Integer = My.Forms.TorlaBex.lfile.FileNames.Length
            General.toolbox.ProgressBar1.Show()
            'sets initial value at selected from index to convert
            General.toolbox.ProgressBar1.Value = 0
            'Scales model to convert from 3ds max unit size to Pandoras Box scale. Default maybe changed.
            Dim ScaleFactor As Double = 1
            'filename of import model
            For Each ThisFile In My.Forms.TorlaBex.lfile.FileNames
                'We wil show the working files process here
                My.Forms.TorlaBex.UpdateMeshListItem(My.Forms.TorlaBex.CurrentMeshName)
                My.Forms.TorlaBex.UpdateCurrentWarpItem(My.Forms.TorlaBex.CurrentMeshName)
                'the supported file formats should be .3ds, .fbx, .obs, .x
                'if model is not .x
                If System.IO.Path.GetExtension(ThisFile).ToLower = ".3ds" Then
                    If cnt = 0 Then
                        My.Forms.TorlaBex.Load3ds(ThisFile, ScaleFactor, True, False, True)
                    Else
                        My.Forms.TorlaBex.Load3ds(ThisFile, ScaleFactor, False, False, True)
                    End If
                End If
                If System.IO.Path.GetExtension(ThisFile).ToLower = ".x" Then
                    My.Forms.TorlaBex.LoadXfile(ThisFile)
                End If
                If System.IO.Path.GetExtension(ThisFile).ToLower = ".fbx" Then
                    ' Unlike the morph-target batch, every .fbx file here imports with scale 1 and
                    ' False in each flag.
                    ImportFromFBXSDK(ThisFile, 1, False, False, False, False)
                End If
                If System.IO.Path.GetExtension(ThisFile).ToLower = ".obj" Then
                    ImportFromFBXSDK(ThisFile, 1, False, False, False, False)
                End If
                'switches the DirectX to  mesh draw mode
                My.Forms.TorlaBex.dmode = TorlaBex.drawmode.mesh
                'this is the function that generatesPB3d and Dxpoints from SimpleMeshHandlerAll
                My.Forms.TorlaBex.Invalidate()
                ' The loaded object's name is kept for deletion after the file is written, and the
                ' source's own folder becomes the output folder.
                ReferenceMeshName = My.Forms.TorlaBex.CurrentMeshName
                MeshName = System.IO.Path.GetFileNameWithoutExtension(ThisFile)
                ExportPath = System.IO.Path.GetDirectoryName(ThisFile)
                'dxfilewrite sub deals with mesh only let choose index sub in measure for 3d warp options.
                If My.Forms.TorlaBex.CurrentMeshName.Contains("Mesh") Then

                    My.Forms.TorlaBex.BypassZoomTexture = False
                    ' Mesh objects regenerate points, faces and UVs on the form before
                    ' generateDXFile writes them.
                    My.Forms.TorlaBex.generatePointsLocalMesh(True)
                    My.Forms.TorlaBex.generateFaces()
                    My.Forms.TorlaBex.generateUV(True)
                    ' The output keeps the source's base name with an .x extension, in the
                    ' source's folder.
                    DxFilewrite.generateDXFile(ExportPath & "\" & MeshName & ".x", False)
                    My.Forms.TorlaBex.BypassZoomTexture = False

                End If

                If My.Forms.TorlaBex.CurrentMeshName.Contains("3d") Then
                    ' 3d warps are converted with an empty string argument and written to the same
                    ' kind of path as meshes.
                    My.Forms.TorlaBex.Convert3DWarpToDXPoints("")
                    DxFilewrite.generateDXFile(ExportPath & "\" & MeshName & ".x", False)
                End If

                'delete shape system resources
                General.toolbox.DeleteObj(ReferenceMeshName, 0, 0, False)
                'increment for change orderLabel indexes
                cnt += 1
                'Updates Progress Bar	
                ratio = cnt / cImporter
                ' Progress uses the same cnt / total ratio as the morph-target batch, reaching 100
                ' after the last file.
                pbValue = ratio * 100
                General.toolbox.ProgressBar1.Value = pbValue
                Application.DoEvents()
            Next
            'Closes Progress dialog
            General.toolbox.ProgressBar1.Hide()

        End If
    End Sub
End Module
