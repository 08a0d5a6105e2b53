Imports System.Globalization
Imports System.Threading
Imports TB = TorlaBex.TorlaBex

' The parts of the warper that run without WPF: the .wrp number reading, the morph index packing,
' the binary canvas command fields, the FFD blend weights, the mask fill, the .x writer as the
' merger reads it, the open/save dialog's file name and the folder dialog's folder.
' The culture is changed by one test, so the tests of this assembly do not run in parallel.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class WrpNumberTests

    <Fact>
    Public Sub StringToDouble_ReadsWithTheThreadCulture_AndTurnsCommasIntoDotsWhenTheProbeAsks()
        ' The thread culture is kept here so the Finally block can put it back, since this test
        ' switches it twice and later tests read numbers with whatever culture is left.
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' ReplaceCommaWithDot is a non-public shared field, so it is reached by reflection. Its
        ' value outlives this test, which is why the Finally block sets it back to False.
        Dim flag = GetType(TB).Assembly.GetType("TorlaBex.loadSettings").GetField("ReplaceCommaWithDot", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Try
            Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo("de-DE")
            ' Under de-DE the comma is the decimal mark, so "1,5" reads as 1.5 with the flag still
            ' False.
            Assert.Equal(1.5, TorlaBex.loadSettings.StringToDouble("1,5"))
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
            ' The exponent form is read too: -2.5E-05 is -0.000025.
            Assert.Equal(-0.000025, TorlaBex.loadSettings.StringToDouble("-2.5E-05"))
            flag.SetValue(Nothing, True)
            ' With the flag True, a comma reads as a decimal mark even under the invariant
            ' culture, where it would otherwise be a group separator.
            Assert.Equal(1.5, TorlaBex.loadSettings.StringToDouble("1,5"))
            ' Text that is not a number throws rather than giving a default value. ThrowsAny
            ' passes for any exception type.
            Assert.ThrowsAny(Of Exception)(Function() TorlaBex.loadSettings.StringToDouble("Revision"))
            ' A file written with decimal dots, read where the comma is the decimal mark: its probe
            ' 1.23 reads as 123 there too, and its numbers must keep their dots.
            Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo("de-DE")
            ' Plain CDbl under de-DE takes the dot as a group separator, so the probe 1.23 becomes
            ' 123.
            Assert.Equal(123.0, CDbl("1.23"))
            ' The flag is still True from above, so under de-DE a dotted number keeps its dot:
            ' "1.5" reads 1.5, not 15.
            Assert.Equal(1.5, TorlaBex.loadSettings.StringToDouble("1.5"))
            Assert.Equal(-0.000025, TorlaBex.loadSettings.StringToDouble("-2.5E-05"))
        Finally
            ' The flag is reset before the culture, both unconditionally, so a failed assertion
            ' above cannot leak either one.
            flag.SetValue(Nothing, False)
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

End Class

Public Class MorphIndexTests

    <Fact>
    Public Sub VertexIndex_IsOffsetBinaryIn256thsOfAUnit_HeldAt16Bits()
        ' Offset binary in 256ths: 32768 + 256 × v. So 1 gives 33024 and -1 gives 32512.
        Assert.Equal(32768.0, TorlaBex.SolvoTo.ConvertToVertexIndexValue(0))
        Assert.Equal(33024.0, TorlaBex.SolvoTo.ConvertToVertexIndexValue(1))
        Assert.Equal(32512.0, TorlaBex.SolvoTo.ConvertToVertexIndexValue(-1))
        ' 32768 + 256 × 1000 passes 65535 and is held there. Likewise -1000 is held at 0.
        Assert.Equal(65535.0, TorlaBex.SolvoTo.ConvertToVertexIndexValue(1000))
        Assert.Equal(0.0, TorlaBex.SolvoTo.ConvertToVertexIndexValue(-1000))
    End Sub

    <Fact>
    Public Sub UVIndex_SpansZeroToOne_HeldAt16Bits()
        ' u is scaled by 65535. Values outside 0..1, such as 1.5 and -0.2, are held at the ends.
        Assert.Equal(0.0, TorlaBex.SolvoTo.ConvertToUVIndexValue(0))
        Assert.Equal(65535.0, TorlaBex.SolvoTo.ConvertToUVIndexValue(1))
        Assert.Equal(65535.0, TorlaBex.SolvoTo.ConvertToUVIndexValue(1.5))
        Assert.Equal(0.0, TorlaBex.SolvoTo.ConvertToUVIndexValue(-0.2))
    End Sub

    <Fact>
    Public Sub HiLo_SplitsTheIndexIntoItsTwoBytes()
        Dim hi, lo As Byte
        ' 33031 = 129 × 256 + 7, so the high byte is 129 and the low byte is 7.
        TorlaBex.SolvoTo.ConvertToHiLoValue(33024 + 7, hi, lo)
        Assert.Equal(CByte(129), hi)
        Assert.Equal(CByte(7), lo)
        TorlaBex.SolvoTo.ConvertToHiLoValue(65535, hi, lo)
        Assert.Equal(CByte(255), hi)
        Assert.Equal(CByte(255), lo)
    End Sub

End Class

Public Class CanvasCommandTests

    <Fact>
    Public Sub Fields_AreLittleEndian_StringsCarryTheirLength()
        ' 513 is 0x0201, so its bytes run low first: 1, 2, 0, 0.
        Assert.Equal(New Byte() {1, 2, 0, 0}, TorlaBex.ByteConverter.AddInt(513))
        Assert.Equal(New Byte() {1, 0}, TorlaBex.ByteConverter.AddShort(1))
        ' 1.0F is IEEE 754 single 0x3F800000, which is written 0, 0, 128, 63.
        Assert.Equal(New Byte() {0, 0, 128, 63}, TorlaBex.ByteConverter.AddFloat(1.0F))
        ' The length prefix is the character count (2), not the byte count, and each character
        ' follows as two UTF-16LE bytes: 'A' is 65, 0.
        Assert.Equal(New Byte() {2, 0, 0, 0, 65, 0, 66, 0}, TorlaBex.ByteConverter.AddString("AB"))
    End Sub

End Class

Public Class FfdTests

    <Fact>
    Public Sub BezierBlend_GivesTheBernsteinWeights_WhichAddUpToOne()
        ' The weight is C(n,k) × t^k × (1-t)^(n-k). For n = 2 and t = 0.5: k = 0 gives 1 × 1 ×
        ' 0.25, and k = 1 gives 2 × 0.5 × 0.5 = 0.5.
        Assert.Equal(0.25, TorlaBex.UpdateGrid.BezierBlend(0, 0.5, 2), 12)
        Assert.Equal(0.5, TorlaBex.UpdateGrid.BezierBlend(1, 0.5, 2), 12)
        ' At t = 0 only the k = 0 weight is left: 0^0 counts as 1, while every other power of t is
        ' 0.
        Assert.Equal(1.0, TorlaBex.UpdateGrid.BezierBlend(0, 0, 10), 12)
        Assert.Equal(0.0, TorlaBex.UpdateGrid.BezierBlend(10, 0, 10), 12)
        Dim sum As Double = 0
        For k As Integer = 0 To 10
            sum += TorlaBex.UpdateGrid.BezierBlend(k, 0.3, 10)
        Next
        ' The weights sum to (t + (1-t))^n = 1. The last argument asks for equality to 12 decimal
        ' places.
        Assert.Equal(1.0, sum, 12)
    End Sub

End Class

Public Class MaskFillTests

    <Fact>
    Public Sub FloodFill_BlackensTheRegionAroundThePoint_UpToBlackPixels()
        Using bmp As New System.Drawing.Bitmap(7, 7)
            For y As Integer = 0 To 6
                For x As Integer = 0 To 6
                    ' The bounds checks keep the ring inside 1..5. Row 0, column 6 and the corners
                    ' outside stay white, and cells 2..4 inside the ring are white.
                    Dim ring As Boolean = (x = 1 Or x = 5 Or y = 1 Or y = 5) And x >= 1 And x <= 5 And y >= 1 And y <= 5
                    bmp.SetPixel(x, y, If(ring, System.Drawing.Color.Black, System.Drawing.Color.White))
                Next
            Next
            ' Filling from the ring's centre should stop at the black ring. The inside turns black
            ' and the outside stays white.
            TorlaBex.Flood.UnsafeFloodFill(bmp, 3, 3, System.Drawing.Color.Black)
            Assert.Equal(System.Drawing.Color.Black.ToArgb(), bmp.GetPixel(2, 4).ToArgb())
            Assert.Equal(System.Drawing.Color.Black.ToArgb(), bmp.GetPixel(4, 2).ToArgb())
            Assert.Equal(System.Drawing.Color.White.ToArgb(), bmp.GetPixel(0, 0).ToArgb())
            Assert.Equal(System.Drawing.Color.White.ToArgb(), bmp.GetPixel(6, 3).ToArgb())
        End Using
    End Sub

End Class

Public Class XFileTests

    ' A 2 x 1 cell grid as generatePointsLocalMesh/generateFaces/generateUV leave it: six points,
    ' four faces, of which the second cell's two are switched off.
    Private Shared Sub Grid(ByRef points() As TB.XYZVector, ByRef faces() As TB.TriangleFaceList, ByRef uvs() As TB.UVList)
        ' Vertex i sits at x = (i Mod 3) - 1 and y = i \ 3. So 0..2 form the bottom row at x = -1,
        ' 0, 1, and 3..5 form the top row. UV v is 1 on the bottom row and 0 on the top.
        ReDim points(5)
        ReDim uvs(5)
        For i As Integer = 0 To 5
            points(i).x = (i Mod 3) - 1
            points(i).y = i \ 3
            points(i).z = -0.5
            uvs(i).u = (i Mod 3) / 2
            uvs(i).v = 1 - i \ 3
        Next
        ReDim faces(3)
        ' Each cell is two triangles sharing the diagonal 0–4 (first cell) or 1–5 (second cell).
        faces(0).a = 4 : faces(0).b = 0 : faces(0).c = 3
        faces(1).a = 0 : faces(1).b = 4 : faces(1).c = 1
        faces(2).a = 5 : faces(2).b = 1 : faces(2).c = 4 : faces(2).NotInUse = True
        faces(3).a = 1 : faces(3).b = 5 : faces(3).c = 2 : faces(3).NotInUse = True
    End Sub

    <Fact>
    Public Sub WrittenMeshes_AreMergedByThePartsOwnReader()
        ' The arrays start as Nothing because Grid fills them ByRef.
        Dim points() As TB.XYZVector = Nothing, faces() As TB.TriangleFaceList = Nothing, uvs() As TB.UVList = Nothing
        Grid(points, faces, uvs)
        ' A Guid-named folder keeps runs from meeting each other's files. The Finally block
        ' removes it with its contents.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "torlabex-x-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            Dim a As String = Path.Combine(dir, "a.x"), b As String = Path.Combine(dir, "b.x"), merged As String = Path.Combine(dir, "m.x")
            TorlaBex.dxFilewrite.WriteDXFile(a, points, faces, Nothing, Nothing, uvs, False, False)
            TorlaBex.dxFilewrite.WriteDXFile(b, points, faces, Nothing, Nothing, uvs, False, False)
            Dim lines() As String = File.ReadAllLines(a)
            ' Vertex 0 is written with six decimals and a trailing comma, as a list entry that is
            ' not the last.
            Assert.Contains("-1.000000;0.000000;-0.500000;,", lines)
            ' Only two faces are counted: the two marked NotInUse are left out of the file.
            Assert.Contains("2; // Amount of faces, followed by face list", lines)
            ' Each vertex also gets a 0,0,-1 entry; the last entry closes its list with ";;".
            Assert.Contains("0.000000;0.000000;-1.000000;;", lines)

            TorlaBex.mergeDxFiles.ExportMergeAllDx(merged, New String() {a, b}, False)
            Dim m() As String = File.ReadAllLines(merged)
            ' The merge adds the counts: 6 + 6 vertices and 2 + 2 faces.
            Assert.Contains("12; // Amount of vertices, followed by vertex list", m)
            Assert.Contains("4; // Amount of faces, followed by face list", m)
            ' The second file's faces are shifted by the first file's six vertices: face (4,0,3)
            ' becomes 10,6,9, and (0,4,1) becomes 6,10,7, which ends the list.
            Assert.Contains("3;10,6,9;,", m)
            Assert.Contains("3;6,10,7;;", m)
            ' The last UV belongs to vertex 5 (u = 2/2 = 1, v = 1 - 1 = 0) and closes the UV list.
            Assert.Contains("1.000000;0.000000;;", m)
            Assert.Equal(12, m.Count(Function(l) l.StartsWith("0.000000;0.000000;-1.000000;")))

            ' A mesh named OBJ, which the part's other .x readers accept, is merged like a Plane one.
            File.WriteAllText(b, File.ReadAllText(b).Replace("Mesh Plane {", "Mesh OBJ {"))
            ' The merge runs on a task with a 10-second wait, so a merge that never ends fails the
            ' test instead of hanging the run.
            Dim merge As Tasks.Task = Tasks.Task.Run(Sub() TorlaBex.mergeDxFiles.ExportMergeAllDx(merged, New String() {a, b}, False))
            Assert.True(merge.Wait(10000), "the merge did not end")
            ' The output must match the all-Plane merge line for line.
            Assert.Equal(m, File.ReadAllLines(merged))
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub IndexMesh_PutsVertexIAtIOnTheXAxis()
        Dim points() As TB.XYZVector = Nothing, faces() As TB.TriangleFaceList = Nothing, uvs() As TB.UVList = Nothing
        Grid(points, faces, uvs)
        ' All six entries are zero except vertex 0, whose z is 1.
        Dim normals(5) As TB.XYZVector
        normals(0).z = 1
        Dim file As String = Path.GetTempFileName()
        Try
            ' The last argument is True here and False above. In this form vertex i is written at
            ' (i, 0, 0) with five decimals, and vertex 5 ends the list.
            TorlaBex.dxFilewrite.WriteDXFile(file, points, faces, normals, Nothing, uvs, False, True)
            Dim lines() As String = IO.File.ReadAllLines(file)
            Assert.Contains("0.00000;0.00000;0.00000;,", lines)
            Assert.Contains("5.00000;0.00000;0.00000;;", lines)
            ' The 0,0,1 given for vertex 0 is not written in six-decimal form.
            Assert.DoesNotContain("0.000000;0.000000;1.000000;,", lines)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub SaveDialog_PutsATypedNameInTheDesktopItShows()
        ' Shown, the dialog shows the Desktop path before any folder is clicked.
        Using dialog As New TorlaBex.OpenSaveFileDialog(False)
            dialog.Show()
            ' DoEvents lets the dialog's showing work run before the name is typed and OK is
            ' clicked.
            Windows.Forms.Application.DoEvents()
            dialog.cmbFile.Text = "plan.x"
            dialog.btnOK.PerformClick()
            ' The result is the shown folder, then a backslash, then the typed name.
            Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\plan.x", dialog.Filename)
        End Using
    End Sub

    <Fact>
    Public Sub SaveDialog_PutsATypedNameInAFolderOpenedBelowADrive()
        ' A temporary folder holding one subfolder, "plans", stands in for a drive.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "torlabex-drive-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "plans"))
        Try
            Using dialog As New TorlaBex.OpenSaveFileDialog(False)
                dialog.Show()
                Windows.Forms.Application.DoEvents()
                ' A drive node with its first folders, as the tree lists a drive (its icons need
                ' the Windows shell, which is not here).
                Dim drive As New Windows.Forms.TreeNode(dir) With {.Tag = dir}
                dialog.trvFileSystem.Nodes.Add(drive)
                ' The private addSourceChildNodes fills the drive node with its folders. Nodes(0)
                ' is then "plans", the only one, and expanding it makes it the folder the typed
                ' name goes into.
                GetType(TorlaBex.OpenSaveFileDialog).GetMethod("addSourceChildNodes", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dialog, {drive})
                drive.Nodes(0).Expand()
                dialog.cmbFile.Text = "plan.x"
                dialog.btnOK.PerformClick()
                Assert.Equal(Path.Combine(dir, "plans") & "\plan.x", dialog.Filename)
            End Using
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub OpenDialog_OpensThePickedFileWhoseNameHasSeveralDots()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "torlabex-open-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            File.WriteAllText(Path.Combine(dir, "scan.txt"), "")
            ' Two files share the name stem, so taking the name only up to its first dot would
            ' pick scan.txt.
            File.WriteAllText(Path.Combine(dir, "scan.2024.txt"), "")
            Using dialog As New TorlaBex.OpenSaveFileDialog(True)
                dialog.Filter = "Text (*.txt)|*.txt"
                dialog.Show()
                Windows.Forms.Application.DoEvents()
                ' The folder is typed into the path box and Enter pressed.
                dialog.txtPath.Text = dir
                ' The private key-up handler is called with Enter, as pressing Enter in the path
                ' box would, so the folder's files are listed under the filter.
                GetType(TorlaBex.OpenSaveFileDialog).GetMethod("txtPath_KeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dialog, {dialog.txtPath, New Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Enter)})
                dialog.cmbFile.Text = "scan.2024.txt"
                dialog.btnOK.PerformClick()
                Assert.Equal(Windows.Forms.DialogResult.OK, dialog.DialogResult)
                Assert.Equal(dir & "\scan.2024.txt", dialog.Filename)
            End Using
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub FolderDialog_GivesTheSelectedFolderEachTimeOkIsPressed()
        Using dialog As New TorlaBex.cFolderBrowserDialog
            dialog.Show()
            Windows.Forms.Application.DoEvents()
            ' A drive and its first folders as the dialog lists them (its tree needs the Windows
            ' shell's icons, which are not here).
            Dim drive As New Windows.Forms.TreeNode("C:\") With {.Name = "C:\", .Tag = "C:\"}
            ' Name carries the full path for these nodes. The result is expected to come from it,
            ' not from the node text.
            Dim users As New Windows.Forms.TreeNode("Users") With {.Name = "C:\Users"}
            Dim temp As New Windows.Forms.TreeNode("Temp") With {.Name = "C:\Temp"}
            dialog.trvFileSystem.Nodes.Add(drive)
            drive.Nodes.Add(users)
            drive.Nodes.Add(temp)
            ' Selecting the node and clicking OK should give its path. A second Show with another
            ' node checks that the result is not kept from the first time.
            dialog.trvFileSystem.SelectedNode = users
            dialog.btnOK.PerformClick()
            Assert.Equal("C:\Users", dialog.FolderName)
            ' Shown again, the next folder is chosen.
            dialog.Show()
            dialog.trvFileSystem.SelectedNode = temp
            dialog.btnOK.PerformClick()
            Assert.Equal("C:\Temp", dialog.FolderName)
            ' A folder on the Desktop keeps its own name, even one with "Desktop" in it.
            Dim desktop As New Windows.Forms.TreeNode("Desktop")
            ' These Desktop nodes have no Name. The result is expected as the Desktop special
            ' folder plus the child's text, with "Desktop" in "Desktop copies" left as it is.
            Dim copies As New Windows.Forms.TreeNode("Desktop copies")
            dialog.trvFileSystem.Nodes.Add(desktop)
            desktop.Nodes.Add(copies)
            dialog.Show()
            dialog.trvFileSystem.SelectedNode = copies
            dialog.btnOK.PerformClick()
            Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\Desktop copies", dialog.FolderName)
        End Using
    End Sub

End Class
