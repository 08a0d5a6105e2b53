' Imports a triangle mesh from a text-format DirectX .x file into the form's mesh list, builds a
' perspective camera framed on a model group, and declares the enums and structures used by the
' rest of the partial TorlaBex form. LoadXfile reads the file strictly in order: header search,
' vertex positions, triangle indices, normals, an optional normal-face list, then texture
' coordinates, with each list ending at its line that ends in a double semicolon. Its result goes
' to AddMeshListItem3DS, after which the toolbox list is refreshed and the new name selected.
' Along the way it updates the shared MeshIndex, CurrentMeshName and changesmade state. The
' remaining types are plain data holders and integer-valued enums with no behaviour of their own.
Option Explicit On

Imports System.Math
Imports System.IO
Imports System.IO.Ports
Imports System.Drawing.Imaging
Imports System.ComponentModel.BackgroundWorker
Imports System.Threading.Thread
Imports System.Net.Sockets
Imports System.Text
Imports System.Globalization
Imports Emgu.CV
Imports Emgu.CV.CvEnum

Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Media3D
Imports Elvozo.Visuals
Imports Elvozo.Models
Imports Elvozo.Cameras
Imports Elvozo.Utilities
Imports Elvozo.Shadows
Imports Elvozo.Animation
Imports System.Windows.Interop

Imports System.Management

Imports MathLibX
Imports MathLibX.Vector
Imports MathLibX.Cartesian
Imports MathLibX.Matrix
Imports MathLibX.Rotation
Imports MathLibX.Surface
Imports MathLibX.QuaternionX

Imports TorlaBex.WarpTools
Imports TorlaBex.General
Imports TorlaBex.toolbox1

Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The empty Catch swallows every exception, including the null-reference error when the file
    ''' ends before an expected section, so a malformed file adds no mesh. The Finally block still
    ''' closes the reader. An Exit Sub for a missing header also skips the fallback selection at the
    ''' end.
    ''' </summary>
    Public Sub LoadXfile(ByVal filename As String)
        Dim sr As StreamReader = Nothing
        Try
            Dim mesh As New MeshGeometry3D
            Dim model As New ModelVisual3D()

            ' TriangleFaces is filled only for the exporter variants flagged by BlenderFileType;
            ' otherwise it is passed on empty.
            Dim TriangleFaces As New System.Windows.Media.Int32Collection

            mesh.Positions.Clear()
            mesh.TriangleIndices.Clear()
            mesh.Normals.Clear()
            mesh.TextureCoordinates.Clear()
            TriangleFaces.Clear()


            sr = My.Computer.FileSystem.OpenTextFileReader(filename)
            Dim line As String = ""
            Dim str As String
            Dim zup As Boolean = False
            Dim BlenderFileType As Boolean = False

            ' Scans for the mesh header. A 'Gmax Exporter V2' line only flags the file type and
            ' scanning continues. The 3DMax2014 header flags the type and stops. The two exact
            ' headers stop without flagging. Reaching the end of the stream without a header
            ' leaves the sub with nothing loaded.
            While True
                line = sr.ReadLine
                If line.Contains("Gmax Exporter V2") Then
                    BlenderFileType = True
                End If
                If line.Contains("Mesh OBJ3DMax2014 {") Then
                    BlenderFileType = True
                    Exit While
                End If
                If (line = "Mesh Plane {") Or (line = "Mesh OBJ {") Then
                    Exit While
                Else
                    If sr.EndOfStream Then
                        Exit Sub
                    End If
                End If

            End While

            ' Only the exact 'Mesh OBJ {' header is treated as Z-up, and the flagged exporter
            ' variants override that back to Y-up.
            If line = "Mesh OBJ {" Then
                zup = True
            End If

            If BlenderFileType Then
                zup = False
            End If

            ' This line holds the vertex count; the loop below is driven by the line terminators,
            ' not by that count.
            line = sr.ReadLine

            Dim astr() As String

            astr = line.Split(";")
            line = sr.ReadLine

            ' Every vertex line but the last ends with ';,'. Y-up data becomes (x, y, -z) and Z-up
            ' data becomes (x, z, -y); for example '1.0;2.0;3.0;,' gives (1, 2, -3) or (1, 3, -2).
            ' InvariantCulture makes '.' the decimal separator whatever the system locale is.
            While line.Contains(";,")

                Dim pt() As String

                pt = line.Split(";")
                If zup Then

                    Dim P As New Point3D(Double.Parse(pt(0), CultureInfo.InvariantCulture), Double.Parse(pt(2), CultureInfo.InvariantCulture), -Double.Parse(pt(1), CultureInfo.InvariantCulture))
                    mesh.Positions.Add(P)
                Else
                    Dim P As New Point3D(Double.Parse(pt(0), CultureInfo.InvariantCulture), Double.Parse(pt(1), CultureInfo.InvariantCulture), -Double.Parse(pt(2), CultureInfo.InvariantCulture))
                    mesh.Positions.Add(P)
                End If

                line = sr.ReadLine

            End While

            ' The final vertex line ends with ';;' and gets the same axis mapping.
            If line.Contains(";;") Then
                Dim pt() As String
                pt = line.Split(";")

                If zup Then

                    Dim P As New Point3D(Double.Parse(pt(0), CultureInfo.InvariantCulture), Double.Parse(pt(2), CultureInfo.InvariantCulture), -Double.Parse(pt(1), CultureInfo.InvariantCulture))
                    mesh.Positions.Add(P)
                Else
                    Dim P As New Point3D(Double.Parse(pt(0), CultureInfo.InvariantCulture), Double.Parse(pt(1), CultureInfo.InvariantCulture), -Double.Parse(pt(2), CultureInfo.InvariantCulture))
                    mesh.Positions.Add(P)
                End If

            End If

            ' Reads the face count line, which is not used to bound the loop.
            line = sr.ReadLine
            astr = line.Split(";")

            str = sr.ReadLine

            ' A face line such as '3;4,5,6;,' loses its first two and last two characters, leaving
            ' '4,5,6', and the indices are added as 6, 5, 4. Negating one axis above mirrors the
            ' mesh, and reversing the winding keeps the triangles facing the same way. This
            ' parsing assumes three-index faces with a two-character '3;' prefix.
            While str.Contains(";,")

                line = str.Substring(2, str.Length - 2)
                line = line.Substring(0, line.Length - 2)

                astr = line.Split(",")

                line = "3;" & astr(0) & "," & astr(1) & "," & astr(2) & ";,"
                mesh.TriangleIndices.Add(CInt(astr(2)))
                mesh.TriangleIndices.Add(CInt(astr(1)))
                mesh.TriangleIndices.Add(CInt(astr(0)))

                str = sr.ReadLine

            End While

            ' The last face line ends with ';;' and is parsed and reversed the same way.
            If str.Contains(";;") Then

                line = str.Substring(2, str.Length - 2)
                line = line.Substring(0, line.Length - 2)

                astr = line.Split(",")

                line = "3;" & astr(0) & "," & astr(1) & "," & astr(2) & ";;"
                mesh.TriangleIndices.Add(CInt(astr(2)))
                mesh.TriangleIndices.Add(CInt(astr(1)))
                mesh.TriangleIndices.Add(CInt(astr(0)))

            End If

            ' Skips the rest of the face block. If the marker never appears, line ends as Nothing,
            ' the reads below return Nothing, and Contains throws, which ends the import through
            ' the Catch.
            Do
                line = sr.ReadLine
            Loop While line IsNot Nothing AndAlso line <> "MeshNormals {"

            ' The first read after the marker is the normal count; the second is the first normal.
            line = sr.ReadLine
            str = sr.ReadLine


            ' Normals get the same axis mapping as positions, so they stay consistent with the
            ' mirrored geometry.
            While str.Contains(";,")

                Dim pt() As String

                pt = str.Split(";")
                If zup Then

                    Dim P As New Point3D(Double.Parse(pt(0), CultureInfo.InvariantCulture), Double.Parse(pt(2), CultureInfo.InvariantCulture), -Double.Parse(pt(1), CultureInfo.InvariantCulture))
                    mesh.Normals.Add(P)
                Else
                    Dim P As New Vector3D(Double.Parse(pt(0), CultureInfo.InvariantCulture), Double.Parse(pt(1), CultureInfo.InvariantCulture), -Double.Parse(pt(2), CultureInfo.InvariantCulture))
                    mesh.Normals.Add(P)
                End If


                str = sr.ReadLine

            End While

            ' After this loop, str holds the line that follows the last normal.
            While str.Contains(";;")
                Dim pt() As String
                pt = str.Split(";")

                If zup Then

                    Dim P As New Vector3D(Double.Parse(pt(0), CultureInfo.InvariantCulture), Double.Parse(pt(2), CultureInfo.InvariantCulture), -Double.Parse(pt(1), CultureInfo.InvariantCulture))
                    mesh.Normals.Add(P)

                Else
                    Dim P As New Vector3D(Double.Parse(pt(0), CultureInfo.InvariantCulture), Double.Parse(pt(1), CultureInfo.InvariantCulture), -Double.Parse(pt(2), CultureInfo.InvariantCulture))
                    mesh.Normals.Add(P)

                End If

                str = sr.ReadLine
            End While

            ' For the flagged variants, the line after the normals is taken as a count and
            ' skipped. The face list that follows is read with the same reversed order into
            ' TriangleFaces instead of into the mesh.
            If BlenderFileType Then

                str = sr.ReadLine

                While str.Contains(";,")
                    line = str.Substring(2, str.Length - 2)
                    line = line.Substring(0, line.Length - 2)

                    astr = line.Split(",")

                    line = "3;" & astr(0) & "," & astr(1) & "," & astr(2) & ";,"
                    TriangleFaces.Add(CInt(astr(2)))
                    TriangleFaces.Add(CInt(astr(1)))
                    TriangleFaces.Add(CInt(astr(0)))

                    str = sr.ReadLine

                End While

                If str.Contains(";;") Then

                    line = str.Substring(2, str.Length - 2)
                    line = line.Substring(0, line.Length - 2)

                    astr = line.Split(",")

                    line = "3;" & astr(0) & "," & astr(1) & "," & astr(2) & ";;"
                    TriangleFaces.Add(CInt(astr(2)))
                    TriangleFaces.Add(CInt(astr(1)))
                    TriangleFaces.Add(CInt(astr(0)))

                End If
            End If


            ' Skips forward to the texture coordinates; a missing marker ends the import through
            ' the Catch, as above.
            Do
                line = sr.ReadLine
            Loop While line IsNot Nothing AndAlso line <> "MeshTextureCoords {"

            line = sr.ReadLine
            str = sr.ReadLine

            ' Texture coordinates are read as 'u;v;,' and stored unchanged, with no axis flip and
            ' no inversion of v.
            While str.Contains(";,")

                Dim pt() As String
                pt = str.Split(";")

                Dim P As New System.Windows.Point((Double.Parse(pt(0), CultureInfo.InvariantCulture)), (Double.Parse(pt(1), CultureInfo.InvariantCulture)))
                mesh.TextureCoordinates.Add(P)

                str = sr.ReadLine


            End While

            If str.Contains(";;") Then

                Dim pt() As String
                pt = str.Split(";")

                Dim P As New System.Windows.Point((Double.Parse(pt(0), CultureInfo.InvariantCulture)), (Double.Parse(pt(1), CultureInfo.InvariantCulture)))
                mesh.TextureCoordinates.Add(P)

            End If

            sr.Close()

            ' Each completed import increments MeshIndex so the generated name differs from
            ' earlier imports; for example, MeshIndex 2 becomes 3, giving '3d DirectX Obj3'.
            MeshIndex += 1

            CurrentMeshName = "3d DirectX Obj" + CStr(MeshIndex)
            ' The new mesh, the still-empty model and the face list are passed together. The
            ' toolbox list is refreshed before the selection is set, so the new name is present in
            ' it.
            AddMeshListItem3DS(CurrentMeshName, model, mesh, TriangleFaces)
            toolbox.RefreshMeshItemList()
            toolbox.tscmbMeshlist.SelectedItem = CurrentMeshName

            ' Reached only when every section parsed without an exception.
            changesmade = True

        Catch ex As Exception
        Finally
            If sr IsNot Nothing Then sr.Close()
        End Try

        ' If the import failed or the name is otherwise absent from MeshCol, CurrentMeshName falls
        ' back to the item at index 1, the first entry of a one-based Visual Basic Collection.
        ' When MeshCol is empty, the name is left unchanged.
        If Not MeshCol.Contains(CurrentMeshName) Then
            If MeshCol.Count > 0 Then
                CurrentMeshName = DirectCast(MeshCol.Item(1), MeshItem).Name
            End If
        End If
    End Sub

    ''' <summary>
    ''' Frames the group from the +Z side: the camera sits on the line through the centre parallel
    ''' to Z, 3 × size away, looking along -Z with Y up. For example, centre (1, 2, 0) and size 4
    ''' give position (1, 2, 12) and a far plane of 40. That reaches well past the centre at
    ''' distance 12. The near plane keeps its default.
    ''' </summary>
    Public Function CreateFreeCamera(ByVal modelGroup As Model3DGroup) As System.Windows.Media.Media3D.Camera
        ' find centerPosition and size of model3Dgroup
        Dim centerPosition As Point3D
        Dim modelSize As Double

        centerPosition = Elvozo.Transformer3ds.GetCenterPosition(modelGroup)
        modelSize = Elvozo.Transformer3ds.GetSize(modelGroup)

        ' set camera's position so that all objects will be visible
        Dim cameraPosition As New Point3D(centerPosition.X, centerPosition.Y, centerPosition.Z + modelSize * 3)

        ' create camera
        Return New PerspectiveCamera() With {
                .Position = cameraPosition,
                .LookDirection = New Vector3D(0, 0, -1),
                .UpDirection = New Vector3D(0, 1, 0),
                .FarPlaneDistance = modelSize * 10
                }
    End Function

    ''' <summary>
    ''' Groups an id with a 2D point and a 3D point in one object; being a Class, it is shared by
    ''' reference when assigned.
    ''' </summary>
    Private Class selectedVertex
        Public id As Integer
        Public Location2D As System.Windows.Point
        Public Location3D As Point3D
    End Class

    Public Enum Cal3DPLMode As Integer
        Camera = 0
        ''' <summary>
        ''' Brackets are needed because Object is a reserved word in Visual Basic.
        ''' </summary>
        [Object] = 1
        Lens = 2
    End Enum

    Public Enum Meshtypes As Integer
        FFDMesh = 0
        TriangleMesh = 1
        CircularDomeMaster = 2
        CircularSphereMap = 3
        ''' <summary>
        ''' The underscore is needed because an identifier cannot start with a digit.
        ''' </summary>
        _3ds = 4
    End Enum

    Public Enum ReceiveMode As Integer
        ASCII = 0
        MaskBytes = 1
    End Enum

    Public Enum StartMode As Integer
        Normal = 0
        Primary = 1
        Stretch_Left = 2
        Stretch_Right = 3
        Secondary = 4
        Q1 = 5
        Q2 = 6
        Q3 = 7
        Q4 = 8
        T1 = 9
        T2 = 10
        T3 = 11
        DualView = 12
        StretchView = 13
        QuadView = 14
        TripleView = 15
    End Enum

    ''' <summary>
    ''' Holds three integer indices plus a NotInUse flag in one value type.
    ''' </summary>
    Public Structure TriangleFaceList
        Public a As Integer
        Public b As Integer
        Public c As Integer
        Public NotInUse As Boolean
    End Structure

    ''' <summary>
    ''' Holds three System.Drawing.PointF corners as float 2D points.
    ''' </summary>
    Public Structure TriangleItem
        Public a As System.Drawing.PointF
        Public b As System.Drawing.PointF
        Public c As System.Drawing.PointF
    End Structure

    Public Structure UVList
        Public u As Double
        Public v As Double
    End Structure

    Public Enum VerticalSelectionMode As Integer
        None = 0
        SkipTop = 1
        SkipBottom = 2
        SkipBoth = 3
    End Enum

    Public Enum WinVersions As Integer
        XP = 0
        Win7 = 1
        Win8_1 = 2
    End Enum

    ''' <summary>
    ''' Being a Structure, an element read from an array or collection into a variable is a copy, so
    ''' changes must be written back to the element to take effect.
    ''' </summary>
    Public Structure XYZVector
        Public x As Double
        Public y As Double
        Public z As Double
        Public ix As Double
        Public iy As Double
        Public iz As Double
        Public InitX As Double
        Public InitY As Double
        Public InitZ As Double
        Public IDx As Integer
        Public IDy As Integer
        Public xoffset As Double
        Public yoffset As Double
        Public zoffset As Double
        Public selected As Boolean
        Public softSelected As Boolean
        Public softSelectedDistance As Double
        Public highlight As Boolean
        Public NotInUse As Boolean
        Public u As Double
        Public v As Double
        Public uoffset As Double
        Public voffset As Double
        Public D3Dx As Double
        Public D3Dy As Double
        Public D3Dz As Double
        Public D3Dnx As Double
        Public D3Dny As Double
        Public D3Dnz As Double
        Public Vertex3dsID As Integer
    End Structure

    Private Structure XYindex
        Public x As Integer
        Public y As Integer
    End Structure

    Public Enum drawmode As Integer
        mesh = 0
        ffd = 1
        obj = 2
        drag3d = 3
        reactive = 4
    End Enum

    Public Enum editmode As Integer
        position = 0
        rotation = 1
        scale = 2
        zoom = 3
        drag = 4
        mask = 5
        maskfill = 6
        maskdelete = 7
        add3DMarker = 8
        positionUV = 9
        Calibrate3DMarker = 10
        Calibrate3DMarkerDrag = 11
    End Enum

    Public Enum selectmode As Integer
        selection = 0
        edit = 1
    End Enum

    ''' <summary>
    ''' Holds one undo record. The type field is an undoTypes value, and the rest are the possible
    ''' payloads.
    ''' </summary>
    Public Structure undoItem
        Public CurrentObjName As String
        ''' <summary>
        ''' Brackets are needed because Type is a reserved word in Visual Basic.
        ''' </summary>
        Public [type] As undoTypes
        Public mask As System.Drawing.Bitmap
        Public zoom As Double
        Public aspect As Double
        Public OffsetX As Double
        Public OffsetY As Double
        ''' <summary>
        ''' The arrays are reference types, so a stored undoItem shares them with whatever array was
        ''' assigned unless a copy was made first.
        ''' </summary>
        Public inpB(,) As XYZVector
        Public outpB(,) As XYZVector
        Public LastObj As String
        Public NextObj As String
        Public NextObjIsNew As Boolean
        Public LastCam As String
        Public NextCam As String
        Public NextCamIsNew As Boolean
    End Structure

    Public Enum undoTypes As Integer
        zoom = 0
        aspect = 1
        offset = 2
        mesh = 3
        mask = 4
        objSelection = 5
        camSelection = 6
    End Enum

End Class
