' Renders the patch editor canvas, builds Base64 data strings from fixture pixel positions, and
' exports the patch as a PNG. OnPaint draws in layers onto a black surface: the background image,
' the grid, each visible fixture's cached image, text labels, the patch outline and header text.
' Every layer scales patch coordinates by m_GridSpace and shifts them by Viewoffset. The two
' generator functions first have each DMX fixture recompute its pixel locations, then pack integer
' values into bytes; GetNeighborPixels and Distance2D supply the circular cell masks for one of
' them. SavePatchAsImage forces zoom to 1, renders one image pixel per patch cell, saves the image
' and restores the zoom.
Imports System.ComponentModel
Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Collections.ObjectModel

Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region " Fields "
#End Region

#Region "Designer"
#End Region


#Region " Canvas Painting "
    ''' <summary>
    ''' Layers are painted in a fixed order, with each one drawn over the earlier ones: background,
    ''' grid, fixtures, per-fixture labels, the white patch outline, then screen-fixed header text.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        e.Graphics.Clear(Color.Black)

        ' Screen pixels per patch cell. Every patch coordinate is multiplied by this value. For
        ' example, a patch 64 cells wide at spacing 8 spans 512 pixels.
        Dim Gridspace As Single = m_GridSpace

        Dim imgx, imgy, imgw, imgh As Integer
        ' The background is stretched over the whole patch area, PatchWidth*Gridspace by
        ' PatchHeight*Gridspace, starting at the view offset. Nearest-neighbour sampling keeps the
        ' scaled pixels as hard-edged blocks.
        If showBG Then
            If Not BGimage Is Nothing Then
                e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                e.Graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                imgx = Viewoffset.X
                imgy = Viewoffset.Y
                ' The Single products are implicitly converted to Integer here, which rounds them
                ' to the nearest whole pixel.
                imgw = Gridspace * PatchWidth
                imgh = Gridspace * PatchHeight
                e.Graphics.DrawImage(BGimage, imgx, imgy, imgw, imgh)
            End If
        End If

        e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
        ' The grid is skipped at spacing 1 or less, because lines would then land on every pixel.
        ' The condition uses And, so both operands are evaluated.
        If cbxShowGrid.Checked And Gridspace > 1 Then
            Dim sp As Integer = m_GridSpace

            ' Dark grey at alpha 128, so the background shows through the lines. The pen is
            ' disposed once both loops finish.
            Dim penGrid As New Pen(Color.FromArgb(128, 64, 64, 64))
            ' The loop runs from 0 to the full patch width inclusive, so both outer edges get a
            ' line. For example, 4 cells at spacing 10 give lines at 0, 10, 20, 30 and 40. Lines
            ' whose screen X falls outside the form are skipped.
            For i As Integer = 0 To CInt(PatchWidth * Gridspace) Step sp
                If (i + Viewoffset.X) >= 0 And (i + Viewoffset.X) < Me.Width Then
                    e.Graphics.DrawLine(penGrid, i + Viewoffset.X, 0 + Viewoffset.Y, i + Viewoffset.X, CInt(PatchHeight * Gridspace) + Viewoffset.Y)
                End If
            Next
            ' Same as the vertical lines, but along Y, with the off-screen test against the form
            ' height.
            For i As Integer = 0 To CInt(PatchHeight * Gridspace) Step sp
                If (i + Viewoffset.Y) >= 0 And (i + Viewoffset.Y) < Me.Height Then
                    e.Graphics.DrawLine(penGrid, 0 + Viewoffset.X, i + Viewoffset.Y, CInt(PatchWidth * Gridspace) + Viewoffset.X, i + Viewoffset.Y)
                End If
            Next
            penGrid.Dispose()
        End If


        ' The patch-position rendering serves both "Patch" and "Patch|Map". Only "Map" uses the
        ' map positions below.
        If cmbView.Text = "Patch" Or cmbView.Text = "Patch|Map" Then
            ' Fixtures are drawn in the dictionary's enumeration order, so a later fixture covers
            ' any earlier one it overlaps.
            For Each fixture As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
                If Not fixture.Value.Hidden Then
                    ' Render settings are chosen per fixture and only written when they differ.
                    ' DMX fixtures get bicubic or nearest-neighbour depending on the high-quality
                    ' menu item. Other fixtures always use nearest-neighbour.
                    If fixture.Value.IsDMXFixture Then
                        If HighQualityRenderingToolStripMenuItem.Checked Then
                            If e.Graphics.InterpolationMode <> Drawing2D.InterpolationMode.Bicubic Then e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.Bicubic
                            If e.Graphics.SmoothingMode <> Drawing2D.SmoothingMode.None Then e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.None
                            If e.Graphics.CompositingQuality <> Drawing2D.CompositingQuality.Default Then e.Graphics.CompositingQuality = Drawing2D.CompositingQuality.Default
                        Else
                            If e.Graphics.InterpolationMode <> Drawing2D.InterpolationMode.NearestNeighbor Then e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                            If e.Graphics.SmoothingMode <> Drawing2D.SmoothingMode.HighSpeed Then e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
                            If e.Graphics.CompositingQuality <> Drawing2D.CompositingQuality.HighSpeed Then e.Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                        End If
                    Else
                        ' border or path
                        e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                    End If


                    If fixture.Value.Selected Then
                        ' Selected fixtures come from the selected-image cache. If the fixture's
                        ' name has no entry, nothing is drawn for that fixture.
                        If FixturePixelSelectedImageList.ContainsKey(fixture.Value.Name) Then
                            ' GetThumbnailImage at the image's own size returns a new image, and
                            ' the Using block disposes that new image after drawing. The cached
                            ' image itself is left in the dictionary.
                            Using img = FixturePixelSelectedImageList(fixture.Value.Name).GetThumbnailImage(FixturePixelSelectedImageList(fixture.Value.Name).Width, FixturePixelSelectedImageList(fixture.Value.Name).Height, Nothing, IntPtr.Zero)
                                If Not cbxtransparentFixtures.Checked Then
                                    ' The point array from ImagePoints is the destination
                                    ' parallelogram, so the bitmap is placed, scaled and skewed as
                                    ' the fixture dictates.
                                    e.Graphics.DrawImage(img, fixture.Value.ImagePoints(Gridspace, False))
                                Else
                                    ' In transparent mode the full source rectangle is drawn
                                    ' through m_ImgAttr, so those image attributes affect how the
                                    ' fixture blends over the layers below.
                                    e.Graphics.DrawImage(img, fixture.Value.ImagePoints(Gridspace, False), GetRect(img), GraphicsUnit.Pixel, m_ImgAttr)
                                End If
                            End Using
                        End If
                    Else
                        ' Unselected fixtures use the normal image cache, with the same
                        ' missing-key and disposal behaviour as the selected branch.
                        If FixturePixelImageList.ContainsKey(fixture.Value.Name) Then
                            Using img = FixturePixelImageList(fixture.Value.Name).GetThumbnailImage(FixturePixelImageList(fixture.Value.Name).Width, FixturePixelImageList(fixture.Value.Name).Height, Nothing, IntPtr.Zero)
                                If Not cbxtransparentFixtures.Checked Then
                                    e.Graphics.DrawImage(img, fixture.Value.ImagePoints(Gridspace, False))
                                Else
                                    e.Graphics.DrawImage(img, fixture.Value.ImagePoints(Gridspace, False), GetRect(img), GraphicsUnit.Pixel, m_ImgAttr)
                                End If
                            End Using
                        End If
                    End If

                    ' Patch and LAN labels appear only for DMX fixtures. Each label is drawn twice
                    ' in black, shifted one pixel right and one pixel down, then once in white on
                    ' top, as a shadow. For example, Position (3,2) at spacing 10 with no offset
                    ' puts the white text at (31,21) and the shadows at (32,21) and (31,22).
                    If cbxShowInfo.Checked And fixture.Value.IsDMXFixture Then
                        If rbPatch.Checked Then
                            ' The text is the start address, subnet and universe, separated by
                            ' commas.
                            e.Graphics.DrawString(fixture.Value.StartAddress & "," & fixture.Value.ArtnetSubnet & "," & fixture.Value.ArtnetDMXUniverse, m_font, Brushes.Black, 1 + fixture.Value.Position.X * Gridspace + 1 + Viewoffset.X, fixture.Value.Position.Y * Gridspace + 1 + Viewoffset.Y)
                            e.Graphics.DrawString(fixture.Value.StartAddress & "," & fixture.Value.ArtnetSubnet & "," & fixture.Value.ArtnetDMXUniverse, m_font, Brushes.Black, fixture.Value.Position.X * Gridspace + 1 + Viewoffset.X, 1 + fixture.Value.Position.Y * Gridspace + 1 + Viewoffset.Y)
                            e.Graphics.DrawString(fixture.Value.StartAddress & "," & fixture.Value.ArtnetSubnet & "," & fixture.Value.ArtnetDMXUniverse, m_font, Brushes.White, fixture.Value.Position.X * Gridspace + 1 + Viewoffset.X, fixture.Value.Position.Y * Gridspace + 1 + Viewoffset.Y)
                        End If
                        ' The text is the adapter and the target IP, separated by a space.
                        If rbLan.Checked Then
                            e.Graphics.DrawString(fixture.Value.ArtnetAdapter & " " & fixture.Value.TargetIP, m_font, Brushes.Black, 1 + fixture.Value.Position.X * Gridspace + 1 + Viewoffset.X, fixture.Value.Position.Y * Gridspace + 1 + Viewoffset.Y)
                            e.Graphics.DrawString(fixture.Value.ArtnetAdapter & " " & fixture.Value.TargetIP, m_font, Brushes.Black, fixture.Value.Position.X * Gridspace + 1 + Viewoffset.X, 1 + fixture.Value.Position.Y * Gridspace + 1 + Viewoffset.Y)
                            e.Graphics.DrawString(fixture.Value.ArtnetAdapter & " " & fixture.Value.TargetIP, m_font, Brushes.White, fixture.Value.Position.X * Gridspace + 1 + Viewoffset.X, fixture.Value.Position.Y * Gridspace + 1 + Viewoffset.Y)
                        End If
                    End If

                    ' ID, angle and size labels are shown for every visible fixture, not only DMX
                    ' fixtures. They use the same three-pass shadow placement.
                    If cbxShowInfo.Checked Then
                        If rbID.Checked Then
                            e.Graphics.DrawString(fixture.Value.index, m_font, Brushes.Black, 1 + fixture.Value.Position.X * Gridspace + 1 + Viewoffset.X, fixture.Value.Position.Y * Gridspace + 1 + Viewoffset.Y)
                            e.Graphics.DrawString(fixture.Value.index, m_font, Brushes.Black, fixture.Value.Position.X * Gridspace + 1 + Viewoffset.X, 1 + fixture.Value.Position.Y * Gridspace + 1 + Viewoffset.Y)
                            e.Graphics.DrawString(fixture.Value.index, m_font, Brushes.White, fixture.Value.Position.X * Gridspace + 1 + Viewoffset.X, fixture.Value.Position.Y * Gridspace + 1 + Viewoffset.Y)
                        End If

                        If rbAngle.Checked Then
                            e.Graphics.DrawString(fixture.Value.Rotation & "°", m_font, Brushes.Black, 1 + fixture.Value.Position.X * Gridspace + 1 + Viewoffset.X, fixture.Value.Position.Y * Gridspace + 1 + Viewoffset.Y)
                            e.Graphics.DrawString(fixture.Value.Rotation & "°", m_font, Brushes.Black, fixture.Value.Position.X * Gridspace + 1 + Viewoffset.X, 1 + fixture.Value.Position.Y * Gridspace + 1 + Viewoffset.Y)
                            e.Graphics.DrawString(fixture.Value.Rotation & "°", m_font, Brushes.White, fixture.Value.Position.X * Gridspace + 1 + Viewoffset.X, fixture.Value.Position.Y * Gridspace + 1 + Viewoffset.Y)
                        End If

                        If rbSize.Checked Then
                            ' The drawn width is expressed as a percentage of the base width,
                            ' using Double division. For example, DrawingSize width 150 and Size
                            ' width 100 give 150 / 1, shown as "150%". A width of 125 over 80
                            ' gives "156.25%".
                            Dim SizeStr As String = fixture.Value.DrawingSize.Width / (fixture.Value.Size.Width / 100)
                            e.Graphics.DrawString(SizeStr & "%", m_font, Brushes.Black, 1 + fixture.Value.Position.X * Gridspace + 1 + Viewoffset.X, fixture.Value.Position.Y * Gridspace + 1 + Viewoffset.Y)
                            e.Graphics.DrawString(SizeStr & "%", m_font, Brushes.Black, fixture.Value.Position.X * Gridspace + 1 + Viewoffset.X, 1 + fixture.Value.Position.Y * Gridspace + 1 + Viewoffset.Y)
                            e.Graphics.DrawString(SizeStr & "%", m_font, Brushes.White, fixture.Value.Position.X * Gridspace + 1 + Viewoffset.X, fixture.Value.Position.Y * Gridspace + 1 + Viewoffset.Y)
                        End If
                    End If
                End If
            Next
        End If


        ' The map view repeats the patch rendering, but uses MapPosition, MapRotation, MapSize and
        ' Map_ImagePoints. Only the interpolation and smoothing modes are touched here;
        ' compositing keeps whatever value it last had.
        If cmbView.Text = "Map" Then
            For Each fixture As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
                If Not fixture.Value.Hidden Then


                    If fixture.Value.IsDMXFixture Then
                        If HighQualityRenderingToolStripMenuItem.Checked Then
                            ' High-quality bicubic is used in map view, whereas patch view uses
                            ' plain bicubic.
                            e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                        Else
                            e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
                        End If
                    Else
                        ' border or path
                        e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                    End If

                    If fixture.Value.Selected Then
                        ' The map caches are looked up with Contains and indexed by name. Their
                        ' images are drawn directly, with no thumbnail copy made.
                        If FixtureMapSelectedImageList.Contains(fixture.Value.Name) Then
                            If Not cbxtransparentFixtures.Checked Then
                                e.Graphics.DrawImage(FixtureMapSelectedImageList(fixture.Value.Name), fixture.Value.Map_ImagePoints(Gridspace, False))
                            Else
                                e.Graphics.DrawImage(FixtureMapSelectedImageList(fixture.Value.Name), fixture.Value.Map_ImagePoints(Gridspace, False), GetRect(FixtureMapSelectedImageList(fixture.Value.Name)), GraphicsUnit.Pixel, m_ImgAttr)
                            End If
                        End If
                    Else
                        If FixtureMapImageList.Contains(fixture.Value.Name) Then
                            If Not cbxtransparentFixtures.Checked Then
                                e.Graphics.DrawImage(FixtureMapImageList(fixture.Value.Name), fixture.Value.Map_ImagePoints(Gridspace, False))
                            Else
                                e.Graphics.DrawImage(FixtureMapImageList(fixture.Value.Name), fixture.Value.Map_ImagePoints(Gridspace, False), GetRect(FixtureMapImageList(fixture.Value.Name)), GraphicsUnit.Pixel, m_ImgAttr)
                            End If
                        End If

                    End If

                    ' Same label layout as in patch view, positioned from MapPosition instead of
                    ' Position.
                    If cbxShowInfo.Checked And fixture.Value.IsDMXFixture Then
                        If rbPatch.Checked Then
                            e.Graphics.DrawString(fixture.Value.StartAddress & "," & fixture.Value.ArtnetSubnet & "," & fixture.Value.ArtnetDMXUniverse, m_font, Brushes.Black, 1 + fixture.Value.MapPosition.X * Gridspace + 1 + Viewoffset.X, fixture.Value.MapPosition.Y * Gridspace + 1 + Viewoffset.Y)
                            e.Graphics.DrawString(fixture.Value.StartAddress & "," & fixture.Value.ArtnetSubnet & "," & fixture.Value.ArtnetDMXUniverse, m_font, Brushes.Black, fixture.Value.MapPosition.X * Gridspace + 1 + Viewoffset.X, 1 + fixture.Value.MapPosition.Y * Gridspace + 1 + Viewoffset.Y)
                            e.Graphics.DrawString(fixture.Value.StartAddress & "," & fixture.Value.ArtnetSubnet & "," & fixture.Value.ArtnetDMXUniverse, m_font, Brushes.White, fixture.Value.MapPosition.X * Gridspace + 1 + Viewoffset.X, fixture.Value.MapPosition.Y * Gridspace + 1 + Viewoffset.Y)
                        End If
                        If rbLan.Checked Then
                            e.Graphics.DrawString(fixture.Value.ArtnetAdapter & " " & fixture.Value.TargetIP, m_font, Brushes.Black, 1 + fixture.Value.MapPosition.X * Gridspace + 1 + Viewoffset.X, fixture.Value.MapPosition.Y * Gridspace + 1 + Viewoffset.Y)
                            e.Graphics.DrawString(fixture.Value.ArtnetAdapter & " " & fixture.Value.TargetIP, m_font, Brushes.Black, fixture.Value.MapPosition.X * Gridspace + 1 + Viewoffset.X, 1 + fixture.Value.MapPosition.Y * Gridspace + 1 + Viewoffset.Y)
                            e.Graphics.DrawString(fixture.Value.ArtnetAdapter & " " & fixture.Value.TargetIP, m_font, Brushes.White, fixture.Value.MapPosition.X * Gridspace + 1 + Viewoffset.X, fixture.Value.MapPosition.Y * Gridspace + 1 + Viewoffset.Y)
                        End If
                    End If

                    If cbxShowInfo.Checked Then
                        If rbID.Checked Then
                            e.Graphics.DrawString(fixture.Value.index, m_font, Brushes.Black, 1 + fixture.Value.MapPosition.X * Gridspace + 1 + Viewoffset.X, fixture.Value.MapPosition.Y * Gridspace + 1 + Viewoffset.Y)
                            e.Graphics.DrawString(fixture.Value.index, m_font, Brushes.Black, fixture.Value.MapPosition.X * Gridspace + 1 + Viewoffset.X, 1 + fixture.Value.MapPosition.Y * Gridspace + 1 + Viewoffset.Y)
                            e.Graphics.DrawString(fixture.Value.index, m_font, Brushes.White, fixture.Value.MapPosition.X * Gridspace + 1 + Viewoffset.X, fixture.Value.MapPosition.Y * Gridspace + 1 + Viewoffset.Y)
                        End If

                        If rbAngle.Checked Then
                            e.Graphics.DrawString(fixture.Value.MapRotation & "°", m_font, Brushes.Black, 1 + fixture.Value.MapPosition.X * Gridspace + 1 + Viewoffset.X, fixture.Value.MapPosition.Y * Gridspace + 1 + Viewoffset.Y)
                            e.Graphics.DrawString(fixture.Value.MapRotation & "°", m_font, Brushes.Black, fixture.Value.MapPosition.X * Gridspace + 1 + Viewoffset.X, 1 + fixture.Value.MapPosition.Y * Gridspace + 1 + Viewoffset.Y)
                            e.Graphics.DrawString(fixture.Value.MapRotation & "°", m_font, Brushes.White, fixture.Value.MapPosition.X * Gridspace + 1 + Viewoffset.X, fixture.Value.MapPosition.Y * Gridspace + 1 + Viewoffset.Y)
                        End If

                        If rbSize.Checked Then
                            ' Same percentage formula as in patch view, using the map sizes.
                            Dim SizeStr As String = fixture.Value.MapDrawingSize.Width / (fixture.Value.MapSize.Width / 100)
                            e.Graphics.DrawString(SizeStr & "%", m_font, Brushes.Black, 1 + fixture.Value.MapPosition.X * Gridspace + 1 + Viewoffset.X, fixture.Value.MapPosition.Y * Gridspace + 1 + Viewoffset.Y)
                            e.Graphics.DrawString(SizeStr & "%", m_font, Brushes.Black, fixture.Value.MapPosition.X * Gridspace + 1 + Viewoffset.X, 1 + fixture.Value.MapPosition.Y * Gridspace + 1 + Viewoffset.Y)
                            e.Graphics.DrawString(SizeStr & "%", m_font, Brushes.White, fixture.Value.MapPosition.X * Gridspace + 1 + Viewoffset.X, fixture.Value.MapPosition.Y * Gridspace + 1 + Viewoffset.Y)
                        End If
                    End If
                End If
            Next
        End If

        '' do Labeling
        e.Graphics.DrawRectangle(Pens.White, 0 + Viewoffset.X, 0 + Viewoffset.Y, PatchWidth * Gridspace, PatchHeight * Gridspace)

        ' Header text sits at fixed screen coordinates and ignores Viewoffset, so it stays in
        ' place while the view pans. The black copy one pixel down and right gives it a shadow.
        If cmbView.Text = "Patch|Map" Then
            e.Graphics.DrawString("Patch View", m_font, Brushes.Black, 6, 36)
            e.Graphics.DrawString("Patch View", m_font, Brushes.RoyalBlue, 5, 35)
        End If

        If cmbView.Text = "Patch" Then
            e.Graphics.DrawString("Patch View", m_font, Brushes.Black, 6, 36)
            e.Graphics.DrawString("Patch View", m_font, Brushes.RoyalBlue, 5, 35)
        End If

        If cmbView.Text = "Map" Then
            e.Graphics.DrawString("Map View", m_font, Brushes.Black, 6, 36)
            e.Graphics.DrawString("Map View", m_font, Brushes.RoyalBlue, 5, 35)
        End If

        ' Export progress is drawn 20 pixels below the view header, using the same shadow
        ' technique.
        If ExportMode Then
            Dim headerString As String = "Exporting: " & ExportValue & " %"
            e.Graphics.DrawString(headerString, m_font, Brushes.Black, 6, 56)
            e.Graphics.DrawString(headerString, m_font, Brushes.RoyalBlue, 5, 55)
        End If


        ' In combined mode, a blue frame is drawn around the canvas area left of Panel1 when
        ' cmbViewText is "Patch". cmbViewText is a separate field from cmbView.Text. The frame
        ' size is derived from the status strip height, menu strip height and fixed margins.
        If cmbView.Text = ("Patch|Map") Then
            If cmbViewText = "Patch" Then
                e.Graphics.DrawRectangle(Pens.RoyalBlue, 4, StatusStrip.Height + 7, Panel1.Location.X - 5, Me.Height - StatusStrip.Height - MenuStrip1.Height - 41)
            End If
        End If

        Return
    End Sub

    ''' <summary>
    ''' Returns the whole bitmap as a rectangle at the origin, for use as the source rectangle in
    ''' the DrawImage overload that takes image attributes.
    ''' </summary>
    Function GetRect(ByRef bit As Bitmap) As Rectangle
        Return New Rectangle(0, 0, bit.Width, bit.Height)
    End Function

#End Region

    ''' <summary>
    ''' Emits one (index, radius) pair for each used pixel of each DMX fixture. The index is 1-based
    ''' in row-major order, X+1 + Y*PatchWidth. For example, with PatchWidth 64, pixel (2,3) gives 3
    ''' + 192 = 195.
    ''' </summary>
    Function GenerateCircleDataString() As String
        Dim IndexList As New ArrayList
        For Each p As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
            If p.Value.IsDMXFixture Then
                ' Recomputed first so that LocationInPatch matches the fixture's current position
                ' and size before it is read.
                p.Value.CalculateDMXPixelLocationsInPatch(False)
                For Each pixel As DMXPixel In p.Value.PixelList
                    If pixel.isUsed Then
                        Dim index As Integer = (pixel.LocationInPatch.X + 1) + (pixel.LocationInPatch.Y * PatchWidth)
                        ' The scale factor is DrawingSize width over Size width, rounded; dividing
                        ' by 1 changes nothing. For example, 300 over 100 gives 3.
                        Dim Diameter As Integer = CInt(p.Value.DrawingSize.Width / (p.Value.Size.Width / 1))
                        ' Halved with CInt, which rounds halves to even. So 3 becomes CInt(1.5) =
                        ' 2, and 5 becomes CInt(2.5) = 2.
                        Diameter = CInt(Diameter / 2)

                        IndexList.Add(index)
                        IndexList.Add(Diameter)
                    End If
                Next
            End If
        Next

        ' Each Integer becomes four bytes in BitConverter's byte order, so n values take 4n bytes.
        ' An empty list gives a zero-length byte array.
        Dim CircleArray As Integer() = IndexList.ToArray(GetType(Integer))
        Dim circleBytes(CircleArray.Length * 4 - 1) As Byte

        For i As Integer = 0 To CircleArray.Length - 1
            Dim b As Byte() = BitConverter.GetBytes(CircleArray(i))
            circleBytes(i * 4) = b(0)
            circleBytes(i * 4 + 1) = b(1)
            circleBytes(i * 4 + 2) = b(2)
            circleBytes(i * 4 + 3) = b(3)
        Next

        ' Base64 carries the binary pairs as text. A reader must decode it and take 32-bit
        ' integers two at a time.
        Return Convert.ToBase64String(circleBytes)
    End Function

    ''' <summary>
    ''' Emits a (covered cell, pixel) pair for every cell inside each pixel's circular mask. Unlike
    ''' the circle string, unused pixels are included here and indices are 0-based. The covered cell
    ''' comes first in each pair.
    ''' </summary>
    Function GenerateMaskDataString() As String
        Dim IndexList As New ArrayList
        For Each p As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
            If p.Value.IsDMXFixture Then
                p.Value.CalculateDMXPixelLocationsInPatch(False)
                For Each pixel As DMXPixel In p.Value.PixelList
                    Dim index As Integer = (pixel.LocationInPatch.X) + (pixel.LocationInPatch.Y * PatchWidth)
                    ' The scale factor is passed unhalved, because GetNeighborPixels halves it
                    ' itself.
                    Dim Diameter As Integer = CInt(p.Value.DrawingSize.Width / (p.Value.Size.Width / 1))

                    ' A cell within reach of several pixels appears in several pairs, each with a
                    ' different owning pixel index.
                    Dim mask() As Integer = GetNeighborPixels(pixel.LocationInPatch, Diameter)
                    For Each m As Integer In mask
                        IndexList.Add(m)
                        IndexList.Add(index)
                    Next
                Next
            End If
        Next

        ' Packed four bytes per Integer in BitConverter's byte order, exactly as in the circle
        ' string.
        Dim MaskArray As Integer() = IndexList.ToArray(GetType(Integer))
        Dim bytes(MaskArray.Length * 4 - 1) As Byte

        For i As Integer = 0 To MaskArray.Length - 1
            Dim b As Byte() = BitConverter.GetBytes(MaskArray(i))
            bytes(i * 4) = b(0)
            bytes(i * 4 + 1) = b(1)
            bytes(i * 4 + 2) = b(2)
            bytes(i * 4 + 3) = b(3)
        Next

        Return Convert.ToBase64String(bytes)
    End Function

    ''' <summary>
    ''' Returns the 0-based row-major indices of patch cells within a Euclidean radius of half the
    ''' given size. For example, centre (5,5) with size 3 gives radius CInt(1.5) = 2. That scans x
    ''' and y from 3 to 7 and keeps 13 cells: (7,5) at distance 2 is kept, while (6,7) at 2.24 is
    ''' dropped. Size 0 or 1 gives radius 0, so only the centre is returned.
    ''' </summary>
    Function GetNeighborPixels(ByVal CenterPoint As Point, ByVal Pixelsize As Integer) As Integer()
        Pixelsize = CInt(Pixelsize / 2)

        Dim MaskArray As New ArrayList

        For yy As Integer = CenterPoint.Y - Pixelsize To CenterPoint.Y + Pixelsize

            For xx As Integer = CenterPoint.X - Pixelsize To CenterPoint.X + Pixelsize
                ' Cells outside the patch are dropped. Without this check, x = -1 on row y would
                ' compute the index of the last cell on row y-1.
                If xx >= 0 And yy >= 0 And xx < PatchWidth And yy < PatchHeight Then
                    If Distance2D(xx, yy, CenterPoint.X, CenterPoint.Y) <= Pixelsize Then
                        Dim index As Integer = (xx + (yy * PatchWidth))
                        MaskArray.Add(index)
                    End If
                End If
            Next
        Next

        Return MaskArray.ToArray(GetType(Integer))
    End Function

    ''' <summary>
    ''' Plain Euclidean distance, compared against the integer radius.
    ''' </summary>
    Private Function Distance2D(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        Dim d1 As Double = x2 - x1
        Dim d2 As Double = y2 - y1
        Return Math.Sqrt(d1 * d1 + d2 * d2)
    End Function

#Region " Export "
    ''' <summary>
    ''' The exported image has one pixel per patch cell. The zoom is forced to 1 before m_GridSpace
    ''' is read and is restored after saving.
    ''' </summary>
    Sub SavePatchAsImage()
        Dim _save As New SaveFileDialog
        _save.Filter = "PNG File(*.png)|*.png"

        If _save.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim storeZoom As Integer = CInt(numZoom.Value)
            numZoom.Value = 1

            ' The bitmap is exactly PatchWidth by PatchHeight pixels.
            Dim bit As New Bitmap(PatchWidth, PatchHeight)
            Dim g As Graphics = Graphics.FromImage(bit)

            Dim Gridspace As Integer = m_GridSpace

            ' with highest resolution
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic

            g.Clear(Color.Black)

            If showBG Then
                If Not BGimage Is Nothing Then
                    ' The background is stretched half a grid cell beyond the patch on both width
                    ' and height.
                    g.DrawImage(BGimage, 0, 0, (Gridspace * PatchWidth) + CInt(Gridspace / 2), (Gridspace * PatchHeight) + CInt(Gridspace / 2))
                End If
            End If

            ' Every fixture is drawn here, including hidden ones, and always from the
            ' selected-image cache. ImagePoints is called with True and no image attributes, so
            ' there is no transparency.
            For Each fixture As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
                If FixturePixelSelectedImageList.ContainsKey(fixture.Value.Name) Then
                    g.DrawImage(FixturePixelSelectedImageList(fixture.Value.Name), fixture.Value.ImagePoints(Gridspace, True))
                End If
            Next

            ' Any exception from Save is caught and shown in a message box, and the zoom is still
            ' restored.
            Try
                bit.Save(_save.FileName)
            Catch ex As Exception
                Sellaza.Tools.Ui.MsgBox.Show(ex.Message, Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            End Try

            ' The drawing surface and bitmap are released before the stored zoom value is put
            ' back.
            g.Dispose()
            bit.Dispose()

            numZoom.Value = storeZoom


        End If
    End Sub

#End Region

End Class
