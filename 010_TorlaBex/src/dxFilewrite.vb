Imports System.Globalization
Imports System.IO

''' <summary>
''' Writes the edited object as a DirectX text model (.x), in the layout mergeDxFiles writes and
''' reads and LoadXfile reads: header, frame "Plane", "Mesh Plane {" with the vertex and face
''' lists, "MeshNormals {" with the normals and their face list, "MeshTextureCoords {" with one
''' texture coordinate a vertex. The data are TorlaBex's DxPoints, DxFaces, DxNormals(Indices) and
''' DxUVs, as generatePointsLocalMesh/generateFaces/generateUV or the Convert3DWarpToDXPoints
''' calls left them.
''' </summary>
Module dxFilewrite

    ''' <summary>
    ''' Set around a call to write the index mesh of a morph target instead: vertex i at (i, 0, 0)
    ''' with the normal (0, 0, -1), as convertDxToIndexFile makes them, faces and texture
    ''' coordinates as they are.
    ''' </summary>
    Public generateIndexXFile As Boolean = False

    ''' <summary>
    ''' Writes the .x file; with no file name the user picks one, and the file is then added to
    ''' the media server's content. isMorph: the points come from
    ''' Convert3DWarpToDXPointsForMorphTarget (x and y negated, z kept) and are turned back.
    ''' </summary>
    Public Sub generateDXFile(ByVal filename As String, ByVal isMorph As Boolean)
        Dim notify As Boolean = False
        If filename = "" Then
            TorlaBex.sfile.FileName = ""
            TorlaBex.sfile.Filter = "DirectX files(*.x)|*.x"
            If TorlaBex.sfile.ShowDialog() <> DialogResult.OK Then Exit Sub
            filename = TorlaBex.sfile.FileName.ToString
            TorlaBex.CurrentSavePath = filename
            notify = True
        End If
        WriteDXFile(filename, TorlaBex.DxPoints, TorlaBex.DxFaces, TorlaBex.DxNormals, TorlaBex.DxNormalsIndices, TorlaBex.DxUVs, isMorph, generateIndexXFile)
        If notify Then PBAutomation.AutoAddContentFromLocalNodeW(filename)
    End Sub

    ''' <summary>
    ''' The writing itself. Faces flagged NotInUse are left out. Without normals each vertex gets
    ''' (0, 0, -1); without normal indices the normals take the vertex faces. Missing texture
    ''' coordinates are written as (0, 0). Numbers are written with a decimal point.
    ''' </summary>
    Friend Sub WriteDXFile(ByVal filename As String, ByVal points() As TorlaBex.XYZVector, ByVal faces() As TorlaBex.TriangleFaceList, ByVal normals() As TorlaBex.XYZVector, ByVal normalIndices As IList(Of Integer), ByVal uvs() As TorlaBex.UVList, ByVal isMorph As Boolean, ByVal indexFile As Boolean)
        Dim ci As CultureInfo = CultureInfo.InvariantCulture
        Dim n As Integer = If(points Is Nothing, 0, points.Length)

        Dim faceLines As New List(Of String)
        Dim normalFaceLines As New List(Of String)
        If faces IsNot Nothing Then
            For f As Integer = 0 To faces.Length - 1
                If faces(f).NotInUse Then Continue For
                faceLines.Add("3;" & faces(f).a & "," & faces(f).b & "," & faces(f).c)
                If normalIndices IsNot Nothing AndAlso normalIndices.Count >= (f + 1) * 3 And Not indexFile Then
                    normalFaceLines.Add("3;" & normalIndices(f * 3 + 2) & "," & normalIndices(f * 3 + 1) & "," & normalIndices(f * 3))
                Else
                    normalFaceLines.Add(faceLines(faceLines.Count - 1))
                End If
            Next
        End If

        Dim normalLines As New List(Of String)
        If normals IsNot Nothing And Not indexFile Then
            For Each nv As TorlaBex.XYZVector In normals
                normalLines.Add(Num(nv.x) & ";" & Num(nv.y) & ";" & Num(nv.z))
            Next
        Else
            For i As Integer = 0 To n - 1
                normalLines.Add("0.000000;0.000000;-1.000000")
            Next
        End If

        Using dx As New StreamWriter(filename, False, System.Text.Encoding.ASCII)
            dx.WriteLine("xof 0302txt 0032")
            dx.WriteLine("Header {")
            dx.WriteLine("1;")
            dx.WriteLine("0;")
            dx.WriteLine("1;")
            dx.WriteLine("}")
            dx.WriteLine("Frame Plane {")
            dx.WriteLine("FrameTransformMatrix {")
            dx.WriteLine("1.0,0.0,0.0,0.0,")
            dx.WriteLine("0.0,1.0,0.0,0.0,")
            dx.WriteLine("0.0,0.0,1.0,0.0,")
            dx.WriteLine("0.0,0.0,0.0,1.0;;")
            dx.WriteLine("}")
            dx.WriteLine("Mesh Plane {")
            dx.WriteLine(n & "; // Amount of vertices, followed by vertex list")
            For i As Integer = 0 To n - 1
                Dim p As TorlaBex.XYZVector = points(i)
                Dim line As String
                If indexFile Then
                    line = i.ToString("0.00000", ci) & ";0.00000;0.00000"
                ElseIf isMorph Then
                    line = Num(-p.x) & ";" & Num(-p.y) & ";" & Num(-p.z)
                Else
                    line = Num(p.x) & ";" & Num(p.y) & ";" & Num(p.z)
                End If
                dx.WriteLine(line & If(i = n - 1, ";;", ";,"))
            Next
            WriteList(dx, faceLines, "; // Amount of faces, followed by face list")
            dx.WriteLine("MeshNormals {")
            WriteList(dx, normalLines, "; // Amount of vertex normals")
            WriteList(dx, normalFaceLines, "; // Amount of faces, followed by face list")
            dx.WriteLine("}")
            dx.WriteLine("MeshTextureCoords {")
            dx.WriteLine(n & "; // Amount of uv pairs")
            For i As Integer = 0 To n - 1
                Dim u As Double = 0, v As Double = 0
                If uvs IsNot Nothing AndAlso i < uvs.Length Then u = uvs(i).u : v = uvs(i).v
                dx.WriteLine(Num(u) & ";" & Num(v) & If(i = n - 1, ";;", ";,"))
            Next
            dx.WriteLine("}")
            dx.WriteLine("}")
            dx.WriteLine("}")
        End Using
    End Sub

    ''' <summary>The count line, then the entries, the last one closed with ";;", the others with ";,".</summary>
    Private Sub WriteList(ByVal dx As StreamWriter, ByVal lines As List(Of String), ByVal countComment As String)
        dx.WriteLine(lines.Count & countComment)
        For i As Integer = 0 To lines.Count - 1
            dx.WriteLine(lines(i) & If(i = lines.Count - 1, ";;", ";,"))
        Next
    End Sub

    Private Function Num(ByVal value As Double) As String
        Return value.ToString("0.000000", CultureInfo.InvariantCulture)
    End Function

End Module
