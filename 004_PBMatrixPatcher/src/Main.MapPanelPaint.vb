' Paints the map panel in layers from back to front: a black clear, the optional background image,
' an optional grid, each visible fixture's map image with optional info labels, and last the patch
' border, a left edge line, the caption and a view frame. Every patch coordinate is multiplied by
' m_GridSpace, which acts as the zoom factor, and shifted by Viewoffset, so panning and zooming
' only change those two values before a repaint. Fixture images are looked up by fixture name in
' FixtureMapImageList or FixtureMapSelectedImageList. The form's checkboxes, radio buttons and
' combo box decide which layers and labels appear on each paint.
Imports Sellaza.Interop.Wbocx
Imports Sellaza.Tools
Imports System.Drawing.Drawing2D
Imports BitmapProcessing
Imports System.Runtime.InteropServices

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    Private Sub Panel1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint
        e.Graphics.Clear(Color.Black)
        ' m_GridSpace is both the grid spacing and the screen pixels per patch cell, so grid lines
        ' always fall on cell boundaries.
        Dim zoomLevel As Single = m_GridSpace

        If showBG Then
            If BGimage IsNot Nothing Then
                ' Nearest-neighbour sampling with the half-pixel offset keeps each background
                ' pixel a sharp square when enlarged, instead of blurring it or shifting it by
                ' half a pixel.
                e.Graphics.InterpolationMode = InterpolationMode.NearestNeighbor
                e.Graphics.PixelOffsetMode = PixelOffsetMode.HighQuality

                Dim x As Integer = Viewoffset.X
                Dim y As Integer = Viewoffset.Y
                ' The image is stretched over the whole patch area whatever its own size; for
                ' example, PatchWidth 32 at zoom 8 draws it 256 pixels wide.
                Dim w As Integer = zoomLevel * PatchWidth
                Dim h As Integer = zoomLevel * PatchHeight
                e.Graphics.DrawImage(BGimage, x, y, w, h)
            End If
        End If

        e.Graphics.InterpolationMode = InterpolationMode.NearestNeighbor
        ' At zoom 1 a line for each cell would cover every pixel, so the grid only appears above
        ' that zoom.
        If cbxShowGrid.Checked And zoomLevel > 1 Then
            Dim gridSpace As Single = Me.m_GridSpace
            Dim pen As New Pen(Color.FromArgb(128, 64, 64, 64))
            Dim i As Integer
            ' Draws one vertical line per cell boundary, including the far edge: PatchWidth 32 at
            ' spacing 8 gives i = 0, 8, ..., 256, which is 33 lines. A line is skipped when its
            ' screen X is below 0 or at or beyond the form width.
            For i = 0 To PatchWidth * zoomLevel Step gridSpace
                If (i + Viewoffset.X >= 0 And i + Viewoffset.X < Me.Width) Then
                    e.Graphics.DrawLine(pen, i + Viewoffset.X, 0 + Viewoffset.Y, i + Viewoffset.X, PatchHeight * zoomLevel + Viewoffset.Y) 'Verticaal
                End If
            Next
            For i = 0 To PatchHeight * zoomLevel Step gridSpace
                If (i + Viewoffset.Y >= 0 And i + Viewoffset.Y < Me.Height) Then
                    e.Graphics.DrawLine(pen, 0 + Viewoffset.X, i + Viewoffset.Y, PatchWidth * zoomLevel + Viewoffset.X, i + Viewoffset.Y) 'Horizontaal
                End If
            Next
        End If

        ' Fixtures are painted in DMXPatchList's enumeration order, so later entries cover earlier
        ' ones where they overlap.
        For Each kvp As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
            If Not kvp.Value.Hidden Then
                ' DMX fixture images are smoothed when scaled, while other entries keep hard pixel
                ' edges.
                If kvp.Value.IsDMXFixture Then
                    e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                Else
                    e.Graphics.InterpolationMode = InterpolationMode.NearestNeighbor
                End If

                ' A selected fixture takes its image from the selected list. If that list has no
                ' entry under the fixture's name, no image is drawn, but the labels below are
                ' still drawn.
                If kvp.Value.Selected Then
                    If FixtureMapSelectedImageList.Contains(kvp.Value.Name) Then
                        If Not cbxtransparentFixtures.Checked Then
                            e.Graphics.DrawImage(CType(FixtureMapSelectedImageList.Item(kvp.Value.Name), Bitmap), kvp.Value.Map_ImagePoints(zoomLevel, False))
                        Else
                            ' The transparent path needs the overload with a source rectangle so
                            ' that m_ImgAttr can be applied, and GetRect supplies that rectangle
                            ' from the bitmap.
                            e.Graphics.DrawImage(CType(FixtureMapSelectedImageList.Item(kvp.Value.Name), Bitmap), kvp.Value.Map_ImagePoints(zoomLevel, False), GetRect(CType(FixtureMapSelectedImageList.Item(kvp.Value.Name), Bitmap)), GraphicsUnit.Pixel, m_ImgAttr)
                        End If
                    End If
                Else
                    If FixtureMapImageList.Contains(kvp.Value.Name) Then
                        If Not cbxtransparentFixtures.Checked Then
                            e.Graphics.DrawImage(CType(FixtureMapImageList.Item(kvp.Value.Name), Bitmap), kvp.Value.Map_ImagePoints(zoomLevel, False))
                        Else
                            e.Graphics.DrawImage(CType(FixtureMapImageList.Item(kvp.Value.Name), Bitmap), kvp.Value.Map_ImagePoints(zoomLevel, False), GetRect(CType(FixtureMapImageList.Item(kvp.Value.Name), Bitmap)), GraphicsUnit.Pixel, m_ImgAttr)
                        End If
                    End If
                End If

                ' Patch and LAN labels are limited to DMX fixtures, while the ID, angle and size
                ' labels below apply to every visible fixture.
                If cbxShowInfo.Checked And kvp.Value.IsDMXFixture Then
                    If rbPatch.Checked Then
                        ' Each label is drawn three times: two black copies shifted one pixel
                        ' right and one pixel down, then white on top, so the text stays readable
                        ' on any background. For example, with MapPosition (10,5), zoom 4 and
                        ' Viewoffset (0,0), the white text is at (41,21) and the black copies are
                        ' at (42,21) and (41,22).
                        e.Graphics.DrawString(kvp.Value.StartAddress & "," & kvp.Value.ArtnetSubnet & "," & kvp.Value.ArtnetDMXUniverse, m_font, Brushes.Black, 1.0F + kvp.Value.MapPosition.X * zoomLevel + 1.0F + Viewoffset.X, kvp.Value.MapPosition.Y * zoomLevel + 1.0F + Viewoffset.Y)
                        e.Graphics.DrawString(kvp.Value.StartAddress & "," & kvp.Value.ArtnetSubnet & "," & kvp.Value.ArtnetDMXUniverse, m_font, Brushes.Black, kvp.Value.MapPosition.X * zoomLevel + 1.0F + Viewoffset.X, 1.0F + kvp.Value.MapPosition.Y * zoomLevel + 1.0F + Viewoffset.Y)
                        e.Graphics.DrawString(kvp.Value.StartAddress & "," & kvp.Value.ArtnetSubnet & "," & kvp.Value.ArtnetDMXUniverse, m_font, Brushes.White, kvp.Value.MapPosition.X * zoomLevel + 1.0F + Viewoffset.X, kvp.Value.MapPosition.Y * zoomLevel + 1.0F + Viewoffset.Y)
                    End If
                    If rbLan.Checked Then
                        e.Graphics.DrawString(kvp.Value.ArtnetAdapter & " " & kvp.Value.TargetIP, m_font, Brushes.Black, 1.0F + kvp.Value.MapPosition.X * zoomLevel + 1.0F + Viewoffset.X, kvp.Value.MapPosition.Y * zoomLevel + 1.0F + Viewoffset.Y)
                        e.Graphics.DrawString(kvp.Value.ArtnetAdapter & " " & kvp.Value.TargetIP, m_font, Brushes.Black, kvp.Value.MapPosition.X * zoomLevel + 1.0F + Viewoffset.X, 1.0F + kvp.Value.MapPosition.Y * zoomLevel + 1.0F + Viewoffset.Y)
                        e.Graphics.DrawString(kvp.Value.ArtnetAdapter & " " & kvp.Value.TargetIP, m_font, Brushes.White, kvp.Value.MapPosition.X * zoomLevel + 1.0F + Viewoffset.X, kvp.Value.MapPosition.Y * zoomLevel + 1.0F + Viewoffset.Y)
                    End If
                End If

                If cbxShowInfo.Checked Then
                    If rbID.Checked Then
                        e.Graphics.DrawString(kvp.Value.index, m_font, Brushes.Black, 1.0F + kvp.Value.MapPosition.X * zoomLevel + 1.0F + Viewoffset.X, kvp.Value.MapPosition.Y * zoomLevel + 1.0F + Viewoffset.Y)
                        e.Graphics.DrawString(kvp.Value.index, m_font, Brushes.Black, kvp.Value.MapPosition.X * zoomLevel + 1.0F + Viewoffset.X, 1.0F + kvp.Value.MapPosition.Y * zoomLevel + 1.0F + Viewoffset.Y)
                        e.Graphics.DrawString(kvp.Value.index, m_font, Brushes.White, kvp.Value.MapPosition.X * zoomLevel + 1.0F + Viewoffset.X, kvp.Value.MapPosition.Y * zoomLevel + 1.0F + Viewoffset.Y)
                    End If

                    If rbAngle.Checked Then
                        e.Graphics.DrawString(kvp.Value.MapRotation & "°", m_font, Brushes.Black, 1.0F + kvp.Value.MapPosition.X * zoomLevel + 1.0F + Viewoffset.X, kvp.Value.MapPosition.Y * zoomLevel + 1.0F + Viewoffset.Y)
                        e.Graphics.DrawString(kvp.Value.MapRotation & "°", m_font, Brushes.Black, kvp.Value.MapPosition.X * zoomLevel + 1.0F + Viewoffset.X, 1.0F + kvp.Value.MapPosition.Y * zoomLevel + 1.0F + Viewoffset.Y)
                        e.Graphics.DrawString(kvp.Value.MapRotation & "°", m_font, Brushes.White, kvp.Value.MapPosition.X * zoomLevel + 1.0F + Viewoffset.X, kvp.Value.MapPosition.Y * zoomLevel + 1.0F + Viewoffset.Y)
                    End If

                    If rbSize.Checked Then
                        ' Gives the drawn width as a percentage of the fixture's MapSize width: 50
                        ' / (200 / 100) yields 25, which is shown as "25%".
                        Dim sizeText As String = kvp.Value.MapDrawingSize.Width / (kvp.Value.MapSize.Width / 100)

                        e.Graphics.DrawString(sizeText & "%", m_font, Brushes.Black, 1.0F + kvp.Value.MapPosition.X * zoomLevel + 1.0F + Viewoffset.X, kvp.Value.MapPosition.Y * zoomLevel + 1.0F + Viewoffset.Y)
                        e.Graphics.DrawString(sizeText & "%", m_font, Brushes.Black, kvp.Value.MapPosition.X * zoomLevel + 1.0F + Viewoffset.X, 1.0F + kvp.Value.MapPosition.Y * zoomLevel + 1.0F + Viewoffset.Y)
                        e.Graphics.DrawString(sizeText & "%", m_font, Brushes.White, kvp.Value.MapPosition.X * zoomLevel + 1.0F + Viewoffset.X, kvp.Value.MapPosition.Y * zoomLevel + 1.0F + Viewoffset.Y)
                    End If
                End If
            End If
        Next

        ' The border is one pixel larger than the scaled patch, so it encloses the last grid line
        ' instead of lying on it.
        e.Graphics.DrawRectangle(Pens.White, 0 + Viewoffset.X, 0 + Viewoffset.Y, PatchWidth * zoomLevel + 1, PatchHeight * zoomLevel + 1)
        ' This line ignores Viewoffset and always marks the panel's left edge at X 0.
        e.Graphics.DrawLine(Pens.RoyalBlue, 0, 0, 0, Panel1.Height)

        ' Uses the same shadow method as the labels: black one pixel down and right, then
        ' RoyalBlue on top.
        e.Graphics.DrawString("Map View", m_font, Brushes.Black, 6.0F, 36.0F)
        e.Graphics.DrawString("Map View", m_font, Brushes.RoyalBlue, 5.0F, 35.0F)

        ' The frame is only drawn in the combined Patch|Map view when cmbViewText is "Map". Its
        ' width is the distance from Panel1 to PanelEdit minus 2 pixels, and its height is the
        ' form height less the status strip, the menu strip and 41 pixels.
        If cmbView.Text = "Patch|Map" Then
            If cmbViewText = "Map" Then e.Graphics.DrawRectangle(Pens.RoyalBlue, 1, StatusStrip.Height + 7, PanelEdit.Location.X - Panel1.Location.X - 2, Me.Height - StatusStrip.Height - MenuStrip1.Height - 41)
        End If
    End Sub

End Class
