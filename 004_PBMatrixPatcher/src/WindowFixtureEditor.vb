' Edits a DMX fixture layout on a grid of cells and manages the shared fixture list. One working
' fixture, m_newfixture, is set up either by a NewFixture overload or by cloning a list entry in
' btnEdit_Click. Mouse and keyboard handlers then write a channel ID and colour mode into its
' pixel map, and a counter advances the next ID. pbGrid paints a cached grid bitmap, then the
' fixture's own image, then a red selection square, so every change to pbGrid's size is followed
' by CreateGrid. Saving clones the working fixture into Main.DMXFixturelist and to disk, then
' rebuilds the vendor/fixture tree that editing and deletion read from.
Imports PB_Matrix_Patcher.DMXFixture
Imports System.Drawing.Drawing2D
Imports Sellaza.Tools.Ui
Imports Sellaza.Tools
Imports System.Collections.Generic

Public Class WindowFixtureEditor

    ''' <summary>
    ''' Cell counts of the grid, kept in step with pbGrid's size; the rotate buttons swap them
    ''' together with pbGrid's width and height.
    ''' </summary>
    Public FixtureWidth As Integer = 10
    Public FixtureHeight As Integer = 10
    ''' <summary>
    ''' The fixture being edited. NewFixture, LoadFixture and the paint and edit handlers all act on
    ''' it, and btnEdit_Click replaces it with a clone of a stored fixture.
    ''' </summary>
    Dim m_newfixture As New DMXFixture()

    ''' <summary>
    ''' 1-based cell under the mouse, computed in pbGrid_MouseMove. Zero, or a value past the
    ''' fixture size, means the pointer is outside the fixture, and every edit handler checks for
    ''' that before writing.
    ''' </summary>
    Dim m_xpos As Integer
    Dim m_ypos As Integer
    ''' <summary>
    ''' 1-based selected cell. It is drawn as the red square and moved by the arrow keys, and Enter
    ''' writes to it.
    ''' </summary>
    Dim m_selposX As Integer = 1
    Dim m_selposY As Integer = 1

    ''' <summary>
    ''' Next channel ID to assign. It grows by m_IDoffset + m_IDGap after each activated pixel while
    ''' auto-increment is on, and wraps back to 1 above 512.
    ''' </summary>
    Dim m_IDindex As Integer
    Dim m_IDoffset As Integer
    Dim m_IDGap As Integer

    Dim m_grid As Bitmap
    ''' <summary>
    ''' Pixel size of one grid cell. Every grid size, line spacing and mouse-to-cell conversion
    ''' divides or multiplies by it.
    ''' </summary>
    Dim m_tempgridspace As Integer = 20
    Dim m_Gridspace As Integer = 10
    ''' <summary>
    ''' Name of the tree node last selected. This is a fixture name for a child node and a vendor
    ''' name for a top-level node, and btnDelete_Click relies on that difference.
    ''' </summary>
    Dim SelectedFixture As String = ""


    Private Sub WindowFixtureEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_tempgridspace = 20
        ' Starts with a 10x10 DMX fixture, start ID 1, three channels per pixel and colour mode 0
        ' (RB1). With 20-pixel cells that gives a 201x201 grid and a channel count of 300.
        NewFixture(True, 10, 10, 1, 3, 0, "Art-Net", "8", False)
        FixtureListChanged()
    End Sub

    Private Sub WindowFixtureEditor_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    End Sub

    Public Sub NewFixture(ByVal isDMXFixture As Boolean, ByVal width As Integer, ByVal height As Integer, ByVal startid As Integer, ByVal offset As Integer, ByVal colorMode As Integer, ByVal DMXProtocol As String, ByVal ColorDepth As String, ByVal ChromASIC As Boolean)
        ' The extra pixel makes room for the closing grid line: for 10 cells CreateGrid draws
        ' lines at 0, 20, …, 200, and the last one only shows in a 201-pixel-wide box.
        pbGrid.Size = New Size(width * m_tempgridspace + 1, height * m_tempgridspace + 1)
        FixtureWidth = width
        FixtureHeight = height
        WStripStatusLabel.Text = "W: " & FixtureWidth
        HStripStatusLabel.Text = "H: " & FixtureHeight
        m_newfixture.Manufacturer = "Custom"
        m_newfixture.Name = "Custom Fixture"
        m_newfixture.IsDMXFixture = isDMXFixture

        ' Initialize must run before the size-based fields below, because they read
        ' m_newfixture.Size, which the call sets.
        m_newfixture.Initialize(FixtureWidth, FixtureHeight, startid, offset, colorMode)


        If isDMXFixture Then
            pbGrid.Size = New Size(width * m_tempgridspace + 1, height * m_tempgridspace + 1)
            ' DMX fixtures get an initial drawing size of five times the cell count. btnEdit_Click
            ' later shows this back as 500 in txtSize.
            m_newfixture.InitDrawingSizeWidth = m_newfixture.Size.Width * 5
            m_newfixture.InitDrawingSizeHeight = m_newfixture.Size.Height * 5
            m_newfixture.DrawingSize = New Size(m_newfixture.Size.Width * 5, m_newfixture.Size.Height * 5)
            m_newfixture.MapDrawingSize = New Size(m_newfixture.Size.Width * 5, m_newfixture.Size.Height * 5)
        Else
            ' A non-DMX fixture is shown at one screen pixel per cell. The mouse and paint
            ' handlers skip selection and editing for it because IsDMXFixture is false.
            pbGrid.Size = New Size(width + 1, height + 1)
            m_newfixture.InitDrawingSizeWidth = m_newfixture.Size.Width
            m_newfixture.InitDrawingSizeHeight = m_newfixture.Size.Height
        End If

        ' Unknown protocol names fall back to Art-Net. This overload does not set KiSync.
        Select Case DMXProtocol
            Case "Art-Net"
                m_newfixture.DmxProtocol = DMXFixture.DMXProtocols.ArtNet
            Case "KiNet V1"
                m_newfixture.DmxProtocol = DMXFixture.DMXProtocols.KiNetv1
            Case "KiNet V2"
                m_newfixture.DmxProtocol = DMXFixture.DMXProtocols.KiNetv2
            Case Else
                m_newfixture.DmxProtocol = DMXFixture.DMXProtocols.ArtNet
        End Select

        m_newfixture.ColorDepth = ColorDepth
        m_newfixture.ChromASIC = ChromASIC

        txtID.Text = startid
        txtOffset.Text = offset
        txtGap.Text = 0


        ' The colour-mode code maps to a radio button: -1 to RB0, 0 to RB1, 1 to RB2 and 2 to RB3.
        ' The same codes are passed as "inv" to SetPixelInfo and decoded as R, RGB, CMY and RGBW
        ' in pbGrid_MouseMove. Any other value leaves the current button unchanged.
        Select Case colorMode
            Case -1
                RB0.Checked = True
            Case 0
                RB1.Checked = True
            Case 1
                RB2.Checked = True
            Case 2
                RB3.Checked = True
        End Select

        m_newfixture.ShowDMXOrder = True
        ' Default channel count is pixels times channels per pixel, for example 10 x 10 x 3 = 300.
        ' txtChCount_TextChanged can override it afterwards.
        m_newfixture.DMXChannelCount = width * height * offset
        cbxDMXOrder.Checked = True
        txtChCount.Text = m_newfixture.DMXChannelCount
        CreateGrid()
        UpdateGridPos()
        txtVendor.Text = m_newfixture.Manufacturer
        txtName.Text = m_newfixture.Name

        m_newfixture.Refresh(True, 20, False)
        Me.Invalidate()
    End Sub


    ''' <summary>
    ''' Same setup as the other overload, but it takes vendor and name, reads an optional "|Sync"
    ''' suffix on the protocol, calls Load after Initialize, and renders at scale 1 for non-DMX
    ''' fixtures instead of always 20.
    ''' </summary>
    Public Sub NewFixture(ByVal isDMXFixture As Boolean, ByVal Vendor As String, ByVal Name As String, ByVal width As Integer, ByVal height As Integer, ByVal startid As Integer, ByVal offset As Integer, ByVal colorMode As Integer, ByVal DMXProtocol As String, ByVal ColorDepth As String, ByVal ChromASIC As Boolean)

        FixtureWidth = width
        FixtureHeight = height
        WStripStatusLabel.Text = "W: " & FixtureWidth
        HStripStatusLabel.Text = "H: " & FixtureHeight
        m_newfixture.Manufacturer = Vendor
        m_newfixture.Name = Name
        m_newfixture.IsDMXFixture = isDMXFixture
        m_newfixture.Initialize(FixtureWidth, FixtureHeight, startid, offset, colorMode)

        If isDMXFixture Then
            pbGrid.Size = New Size(width * m_tempgridspace + 1, height * m_tempgridspace + 1)
            m_newfixture.InitDrawingSizeWidth = m_newfixture.Size.Width * 5
            m_newfixture.InitDrawingSizeHeight = m_newfixture.Size.Height * 5
            m_newfixture.DrawingSize = New Size(m_newfixture.Size.Width * 5, m_newfixture.Size.Height * 5)
            m_newfixture.MapDrawingSize = New Size(m_newfixture.Size.Width * 5, m_newfixture.Size.Height * 5)
        Else
            pbGrid.Size = New Size(width + 1, height + 1)
            m_newfixture.InitDrawingSizeWidth = m_newfixture.Size.Width
            m_newfixture.InitDrawingSizeHeight = m_newfixture.Size.Height
        End If


        ' WindowNewFixture appends "|Sync" to a KiNet protocol whose Sync box is ticked.
        Select Case DMXProtocol.Split("|"c)(0)
            Case "Art-Net"
                m_newfixture.DmxProtocol = DMXFixture.DMXProtocols.ArtNet
            Case "KiNet V1"
                m_newfixture.DmxProtocol = DMXFixture.DMXProtocols.KiNetv1
            Case "KiNet V2"
                m_newfixture.DmxProtocol = DMXFixture.DMXProtocols.KiNetv2
            Case Else
                m_newfixture.DmxProtocol = DMXFixture.DMXProtocols.ArtNet
        End Select
        ' For example, "KiNet V2|Sync" selects KiNetv2 above and sets KiSync to True, while a
        ' plain "KiNet V2" leaves KiSync False.
        m_newfixture.KiSync = DMXProtocol.EndsWith("|Sync")

        m_newfixture.ColorDepth = ColorDepth
        m_newfixture.ChromASIC = ChromASIC

        txtID.Text = startid
        txtOffset.Text = offset
        txtGap.Text = 0


        Select Case colorMode
            Case -1
                RB0.Checked = True
            Case 0
                RB1.Checked = True
            Case 1
                RB2.Checked = True
            Case 2
                RB3.Checked = True
        End Select

        m_newfixture.ShowDMXOrder = True
        m_newfixture.DMXChannelCount = width * height * offset
        cbxDMXOrder.Checked = True
        txtChCount.Text = m_newfixture.DMXChannelCount
        ' Load runs after the protocol, depth and channel count are set and before CreateGrid, so
        ' the fixture is fully configured before the grid and image are rebuilt.
        m_newfixture.Load(width, height, isDMXFixture)
        CreateGrid()
        UpdateGridPos()
        txtVendor.Text = m_newfixture.Manufacturer
        txtName.Text = m_newfixture.Name

        If isDMXFixture Then
            m_newfixture.Refresh(True, 20, False)
        Else
            m_newfixture.Refresh(True, 1, False)
        End If

        Me.Invalidate()

    End Sub


    ''' <summary>
    ''' Reopens an existing fixture that btnEdit_Click has already put into m_newfixture. It resizes
    ''' the grid at 20 pixels per cell whether or not the fixture is DMX, and copies colour, name
    ''' and vendor back into the editor controls.
    ''' </summary>
    Public Sub LoadFixture(ByVal width As Integer, ByVal height As Integer, ByVal isdmxfixture As Boolean)

        pbGrid.Size = New Size(width * m_tempgridspace + 1, height * m_tempgridspace + 1)
        FixtureWidth = width
        FixtureHeight = height

        m_newfixture.Load(FixtureWidth, FixtureHeight, isdmxfixture)

        CreateGrid()


        pbColor.BackColor = m_newfixture.FixtureColor
        txtName.Text = m_newfixture.Name
        txtVendor.Text = m_newfixture.Manufacturer

    End Sub


    ''' <summary>
    ''' Redraws the cached background bitmap to the current pbGrid size: a grey fill with black
    ''' lines every m_tempgridspace pixels. Callers must resize pbGrid first, because the bitmap
    ''' takes pbGrid's dimensions.
    ''' </summary>
    Private Sub CreateGrid()
        WStripStatusLabel.Text = "W: " & FixtureWidth
        HStripStatusLabel.Text = "H: " & FixtureHeight
        Dim Font1 As New Font("Arial", 6, FontStyle.Regular, GraphicsUnit.Point, 0)
        m_grid = New Bitmap(pbGrid.Width, pbGrid.Height, Imaging.PixelFormat.Format32bppArgb)
        Dim G1 As Graphics
        G1 = Graphics.FromImage(m_grid)
        G1.FillRectangle(Brushes.Gray, 0, 0, m_grid.Width, m_grid.Height)

        ' The loop runs up to and including pbGrid.Width, so for a 201-pixel grid the last
        ' vertical line lands at x = 200.
        For x = 0 To pbGrid.Width Step m_tempgridspace
            G1.DrawLine(Pens.Black, x, 0, x, pbGrid.Height)
        Next
        For y = 0 To pbGrid.Height Step m_tempgridspace
            G1.DrawLine(Pens.Black, 0, y, pbGrid.Width, y)
        Next

        pbGrid.Refresh()
    End Sub

    ''' <summary>
    ''' Centres the grid inside PanelPatch on each axis where it fits. On an axis where it is
    ''' larger, the grid is pinned 3 pixels from that edge so the panel can scroll from the start.
    ''' For example, a 201x201 grid in a 400x300 panel lands at about (100, 50).
    ''' </summary>
    Public Sub UpdateGridPos()
        If pbGrid.Size.Height > PanelPatch.Size.Height Then
            pbGrid.Location = New Point(pbGrid.Location.X, 3)
        Else
            ' The "/" operator gives Doubles here, which are rounded to whole pixels when the
            ' Point is built.
            pbGrid.Location = New Point(PanelPatch.Size.Width / 2 - pbGrid.Size.Width / 2, PanelPatch.Size.Height / 2 - pbGrid.Size.Height / 2)
        End If
        If pbGrid.Size.Width > PanelPatch.Size.Width Then
            ' The width check runs second, so it overrides only the X that the height branch may
            ' have centred and keeps that branch's Y.
            pbGrid.Location = New Point(3, pbGrid.Location.Y)
        Else
            pbGrid.Location = New Point(PanelPatch.Size.Width / 2 - pbGrid.Size.Width / 2, pbGrid.Location.Y)
        End If
    End Sub

    Private Sub Window_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' The edit panel takes a fixed 206-pixel strip at the right edge and the patch panel fills
        ' the rest. Resizing PanelPatch fires PanelPatch_SizeChanged, and UpdateGridPos then runs
        ' after it to apply the 3-pixel pinning for oversized grids.
        PanelEdit.Location = New Point(Me.Width - 220, 27)
        PanelEdit.Size = New Size(206, Me.Height - 85)
        PanelPatch.Size = New Size(Me.Width - 225, Me.Height - 85)
        UpdateGridPos()
    End Sub


    Private Sub PanelPatch_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PanelPatch.SizeChanged
        ' Always centres, even when the grid is larger than the panel. When the window is resized,
        ' the following UpdateGridPos call corrects that.
        pbGrid.Location = New Point(PanelPatch.Size.Width / 2 - pbGrid.Size.Width / 2, PanelPatch.Size.Height / 2 - pbGrid.Size.Height / 2)
    End Sub

    Private Sub pbGrid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbGrid.Paint
        ' Drawing order matters: the grid bitmap goes underneath, the fixture image covers it, and
        ' the selection square goes on top.
        e.Graphics.DrawImage(m_grid, 0, 0)
        If m_newfixture.Image IsNot Nothing Then
            e.Graphics.DrawImage(m_newfixture.Image, 0, 0)
        End If
        If m_newfixture.IsDMXFixture Then
            With e.Graphics
                Dim j As Integer = m_tempgridspace
                ' Converts the 1-based selection to pixels. Cell (3, 2) with 20-pixel cells
                ' becomes the square at (40, 20).
                .DrawRectangle(Pens.Red, m_selposX * j - j, m_selposY * j - j, j, j)
            End With
        End If
    End Sub

    Private Sub pbGrid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbGrid.MouseMove
        Dim previousXpos As Integer = m_xpos
        Dim previousYpos As Integer = m_ypos
        Dim MouseP As Point = pbGrid.PointToClient(MousePosition)
        ' Rounds (x + half a cell) / cell to the nearest whole number. With 20-pixel cells, x = 35
        ' gives 45 / 20 = 2.25, so column 2, the cell drawn from 20 to 40. Positions at the very
        ' left edge can round to 0, which counts as outside.
        m_xpos = CInt((MouseP.X + m_tempgridspace / 2) / m_tempgridspace)
        m_ypos = CInt((MouseP.Y + m_tempgridspace / 2) / m_tempgridspace)
        Dim pixelKey As String = m_xpos & "," & m_ypos
        Dim currentpos As New Point(m_xpos, m_ypos)
        XStripStatusLabel.Text = "X: " & m_xpos
        YStripStatusLabel.Text = "Y: " & m_ypos

        ' Upper bounds are Size + 1, so valid cells run from 1 to Size inclusive. Status labels
        ' are updated only for DMX fixtures.
        If m_xpos > 0 And m_xpos < m_newfixture.Size.Width + 1 And m_ypos > 0 And m_ypos < m_newfixture.Size.Height + 1 And m_newfixture.IsDMXFixture Then
            CHIDStripStatusLabel.Text = "Ch ID: " & m_newfixture.GetIDfromPixelInfo(pixelKey)
            Dim modeName As String = m_newfixture.GetINVfromPixelInfo(pixelKey)
            Select Case modeName
                Case "0"
                    modeName = "RGB"
                Case "1"
                    modeName = "CMY"
                Case "2"
                    modeName = "RGBW"
                Case "-1"
                    modeName = "R"
            End Select
            CHINVStripStatusLabel.Text = "Mode: " & modeName
        End If

        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' During a drag, a pixel is written only when the pointer enters a new cell. Holding
            ' the button inside one cell therefore does not write it again or advance the ID
            ' again.
            If Not m_xpos = previousXpos Or Not m_ypos = previousYpos Then
                If m_xpos > 0 And m_xpos < m_newfixture.Size.Width + 1 And m_ypos > 0 And m_ypos < m_newfixture.Size.Height + 1 And m_newfixture.IsDMXFixture Then


                    m_selposX = m_xpos
                    m_selposY = m_ypos

                    Dim inv As Integer = 0
                    Dim add As Integer = 0

                    ' Channels per pixel passed to SetPixelInfo follow the colour mode: 1 for R, 3
                    ' for CMY, 4 for RGBW, and for RGB 1 when the offset is 1, otherwise 3. Only
                    ' one radio button is normally checked, so only one of these blocks applies.
                    If RB1.Checked Then
                        inv = 0
                        If m_IDoffset = 1 Then
                            add = 1
                        Else
                            add = 3
                        End If
                    End If
                    If RB2.Checked Then
                        inv = 1
                        add = 3
                    End If
                    If RB3.Checked Then
                        inv = 2
                        add = 4
                    End If
                    If RB0.Checked Then
                        inv = -1
                        add = 1
                    End If


                    m_newfixture.SetPixelInfo(pixelKey, m_IDindex, inv, add)
                    ' The fixture image is rebuilt after every write so that pbGrid_Paint shows
                    ' the new pixel.
                    m_newfixture.UpdatePixelImage(True, 20)

                    ' The ID advances only when the pixel is active after SetPixelInfo, so a write
                    ' that leaves the pixel inactive does not use up an ID.
                    If m_newfixture.isActive(pixelKey) Then
                        If cbxAutoIncr.Checked Then
                            m_IDindex += m_IDoffset + m_IDGap
                        End If

                        ' Checks the 512-channel DMX universe limit. Starting at 1 with a step of
                        ' 3, IDs run 1, 4, …, 511; the next step reaches 514, which shows the
                        ' message, resets the counter to 1 and exits without repainting.
                        If m_IDindex > 512 Then
                            MsgBox.Show("DMX Universe Full!")

                            m_IDindex = 1
                            Exit Sub
                        Else
                            txtID.Text = m_IDindex
                        End If
                    End If

                    pbGrid.Invalidate()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the first cell of a click, because MouseMove only writes when the cell changes. It
    ''' uses m_xpos and m_ypos from the last MouseMove rather than the event's coordinates.
    ''' </summary>
    Private Sub pbGrid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbGrid.MouseDown
        If m_xpos > 0 And m_xpos < m_newfixture.Size.Width + 1 And m_ypos > 0 And m_ypos < m_newfixture.Size.Height + 1 And m_newfixture.IsDMXFixture Then
            Dim pixelKey As String = m_xpos & "," & m_ypos
            Dim currentpos As New Point(m_xpos, m_ypos)

            Dim inv As Integer = 0
            Dim add As Integer = 0

            If RB1.Checked Then
                inv = 0
                If m_IDoffset = 1 Then
                    add = 1
                Else
                    add = 3
                End If

            End If
            If RB2.Checked Then
                inv = 1
                add = 3
            End If
            If RB3.Checked Then
                inv = 2
                add = 4
            End If
            If RB0.Checked Then
                inv = -1
                add = 1
            End If

            m_newfixture.SetPixelInfo(pixelKey, m_IDindex, inv, add)
            m_newfixture.UpdatePixelImage(True, 20)

            ' Moving focus to the hidden box takes it away from the ID and offset text boxes, so
            ' later keystrokes do not edit them.
            txtdummy.Focus() 'remove Focus from all inputboxes

            If m_newfixture.isActive(pixelKey) Then
                If cbxAutoIncr.Checked Then
                    m_IDindex += m_IDoffset + m_IDGap
                End If

                If m_IDindex > 512 Then
                    MsgBox.Show("DMX Universe Full!")

                    m_IDindex = 1
                    Exit Sub
                Else
                    txtID.Text = m_IDindex
                End If
            End If

        End If
        txtdummy.Focus()
        pbGrid.Invalidate() 'refresh grid
    End Sub

    ''' <summary>
    ''' The selection square moves only when the button is released over a valid cell, so a click
    ''' leaves the selection on that cell for the arrow keys to continue from.
    ''' </summary>
    Private Sub pbGrid_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbGrid.MouseUp
        If m_xpos > 0 And m_xpos < m_newfixture.Size.Width + 1 And m_ypos > 0 And m_ypos < m_newfixture.Size.Height + 1 And m_newfixture.IsDMXFixture Then
            Dim pixelKey As String = m_xpos & "," & m_ypos
            Dim currentpos As New Point(m_xpos, m_ypos)

            m_selposX = m_xpos
            m_selposY = m_ypos

            pbGrid.Refresh()
        End If
    End Sub

    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        'For initialization deactivates all LEDs and shows fresh grid. Doesn't reset Fixture Color.
        m_newfixture.ClearAllPixelInfo()
        CreateGrid()
        ' Reloads the counter, step and gap from the text boxes, so the next write starts again at
        ' the ID shown. Writing m_IDindex back to txtID turns the text into its plain number form,
        ' for example "007" becomes "7".
        If cbxAutoIncr.Checked Then
            If IsNumeric(txtID.Text) And IsNumeric(txtOffset.Text) Then
                m_IDindex = CInt(txtID.Text)
                m_IDoffset = CInt(txtOffset.Text)
                m_IDGap = CInt(txtGap.Text)
                txtID.Text = m_IDindex
                txtID.Enabled = False
                txtOffset.Enabled = False
            End If
        Else
            If IsNumeric(txtID.Text) Then m_IDindex = CInt(txtID.Text)
            txtID.Enabled = True
            txtOffset.Enabled = True
        End If
    End Sub


    ''' <summary>
    ''' Turning auto-increment on copies the ID, offset and gap into the counter fields and locks
    ''' the ID and offset boxes and RB1–RB3, so the step cannot change during a run. Nothing is
    ''' locked unless both ID and offset are numeric. Turning it off re-reads the ID and unlocks
    ''' them.
    ''' </summary>
    Private Sub cbxAutoIncr_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxAutoIncr.CheckedChanged
        If cbxAutoIncr.Checked Then
            If IsNumeric(txtID.Text) And IsNumeric(txtOffset.Text) Then
                m_IDindex = CInt(txtID.Text)
                m_IDoffset = CInt(txtOffset.Text)
                m_IDGap = CInt(txtGap.Text)
                txtID.Enabled = False
                txtOffset.Enabled = False
                RB1.Enabled = False
                RB2.Enabled = False
                RB3.Enabled = False
            End If
        Else
            If IsNumeric(txtID.Text) Then m_IDindex = CInt(txtID.Text)
            txtID.Enabled = True
            txtOffset.Enabled = True
            RB1.Enabled = True
            RB2.Enabled = True
            RB3.Enabled = True
        End If
        ' Gives focus back to the grid so that arrow keys and Enter reach pbgrid_KeyDown.
        pbGrid.Focus()
    End Sub

    Private Sub txtID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtID.TextChanged
        ' Keeps the counter in step with manual edits. It also fires when the edit handlers write
        ' the advanced ID back, which simply reads the same value again.
        If IsNumeric(txtID.Text) Then m_IDindex = CInt(txtID.Text)
    End Sub

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        WindowNewFixture.Show()
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' The list is keyed by fixture name, so an empty name cannot be stored.
        If txtName.Text = "" Then
            MsgBox.Show("Please enter unique fixturename.")
            Exit Sub
        End If

        If Main.DMXFixturelist.Contains(txtName.Text) Then
            Dim ret As DialogResult = MsgBox.Show("Do you really want to overwrite existing fixture?", "Save Fixture", MessageBoxButtons.YesNoCancel)
            If ret = DialogResult.Yes Then
                ' Overwriting means removing the old entry by name before
                ' CreateAndSaveNewFixtureItem adds the new one under the same key.
                Main.DMXFixturelist.Remove(txtName.Text)
            ElseIf ret = DialogResult.No Or DialogResult.Cancel Then
                Exit Sub
            End If
        End If

        CreateAndSaveNewFixtureItem()
        FixtureListChanged()

    End Sub

    ''' <summary>
    ''' Rebuilds the tree in two passes. First, top-level nodes are made for the distinct non-empty
    ''' vendors, sorted by SortedList key order. Then each fixture becomes a child of its vendor
    ''' node. Fixtures with no vendor are left out of the tree.
    ''' </summary>
    Public Sub FixtureListChanged()
        trvFixtures.Nodes.Clear()

        Dim UniqueVendorList As New SortedList
        For Each fixture As DMXFixture In Main.DMXFixturelist
            If Not UniqueVendorList.ContainsKey(fixture.Manufacturer) Then
                If fixture.Manufacturer <> "" Then UniqueVendorList.Add(fixture.Manufacturer, fixture.Manufacturer)
            End If
        Next

        Dim Vendors As IDictionaryEnumerator = UniqueVendorList.GetEnumerator()

        While Vendors.MoveNext()
            Dim Vendor = DirectCast(Vendors.Current, DictionaryEntry)
            trvFixtures.Nodes.Add(Vendor.Key, Vendor.Value)
        End While

        For Each fixture As DMXFixture In Main.DMXFixturelist
            If Not fixture.Manufacturer = "" Then
                If trvFixtures.Nodes.ContainsKey(fixture.Manufacturer) Then
                    Dim VendorNode As TreeNode = trvFixtures.Nodes(fixture.Manufacturer)
                    Dim tn As New TreeNode(fixture.Name)
                    ' The node Name is set to the fixture name because trvFixtures_AfterSelect
                    ' copies Name into SelectedFixture, which is then used as the list key.
                    tn.Name = fixture.Name
                    tn.Text = fixture.Name
                    VendorNode.Nodes.Add(tn)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Stores a clone rather than m_newfixture itself, because the editor keeps changing
    ''' m_newfixture after saving. KeepImagesOnClone is switched on only for this clone and switched
    ''' off again, so the clone made in btnEdit_Click runs with the flag off.
    ''' </summary>
    Private Sub CreateAndSaveNewFixtureItem()
        Dim newItem As New DMXFixture
        m_newfixture.KeepImagesOnClone = True
        newItem = CType(m_newfixture.Clone(), DMXFixture)
        m_newfixture.KeepImagesOnClone = False
        ' The disk save happens before ShowDMXOrder is cleared. Only the in-memory list copy has
        ' the DMX-order overlay turned off.
        SaveFixtureToDisc.SaveFixture(newItem)
        newItem.ShowDMXOrder = False
        Main.DMXFixturelist.Add(newItem, txtName.Text)
        Main.FixtureListChanged()

        FixtureListChanged()
        pbGrid.Focus()
    End Sub

    Private Sub txtName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
        m_newfixture.Name = txtName.Text
    End Sub


    Private Sub txtVendor_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtVendor.TextChanged
        m_newfixture.Manufacturer = txtVendor.Text
    End Sub

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        Dim fix As New DMXFixture
        ' Video tiles (fixtures whose IsDMXFixture is False) are refused. A DMX fixture is cloned,
        ' so edits do not touch the stored entry until it is saved again.
        If SelectedFixture <> "" Then

            If Main.DMXFixturelist.Contains(SelectedFixture) Then
                If Not DirectCast(Main.DMXFixturelist.Item(SelectedFixture), DMXFixture).IsDMXFixture Then
                    MsgBox.Show("Video Tiles can not be edited.")
                    Exit Sub
                End If
                fix = DirectCast(Main.DMXFixturelist.Item(SelectedFixture), DMXFixture)
                m_newfixture = CType(fix.Clone(), DMXFixture)
                m_newfixture.ShowDMXOrder = True
                txtVendor.Text = m_newfixture.Manufacturer
                txtName.Text = m_newfixture.Name
                txtChCount.Text = m_newfixture.DMXChannelCount
                ' Shows the drawing size as a percentage of the cell count. A 10-wide fixture with
                ' InitDrawingSizeWidth 50 shows 500, which txtSize_TextChanged turns back into 50.
                txtSize.Text = CInt((m_newfixture.InitDrawingSizeWidth / m_newfixture.Size.Width * 100))
                cbxDMXOrder.Checked = True
                LoadFixture(m_newfixture.Size.Width, m_newfixture.Size.Height, m_newfixture.IsDMXFixture)
                pbGrid.Focus()
            End If
        End If
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If SelectedFixture <> "" Then
            Dim Ret As DialogResult = MsgBox.Show("Do you really want to delete " & SelectedFixture & " ?", "Delete Fixture", MessageBoxButtons.YesNoCancel)
            If Ret = DialogResult.Yes Then
                Dim FixItem As String = SelectedFixture
                DeleteFixtureFromDisc.DeleteFixture(FixItem)
                ' If the selection is not a fixture key, it is treated as a vendor node. In that
                ' case every fixture of that vendor is removed from the list and deleted from
                ' disk.
                If Main.DMXFixturelist.Contains(FixItem) Then

                    Main.DMXFixturelist.Remove(FixItem)
                    Main.FixtureListChanged()
                    FixtureListChanged()
                Else

                    ' Names are collected first and removed afterwards so that the list is not
                    ' changed while the For Each loop is still enumerating it.
                    Dim List As New List(Of String)
                    For Each fix As DMXFixture In Main.DMXFixturelist
                        If fix.Manufacturer = FixItem Then
                            List.Add(fix.Name)
                        End If
                    Next

                    For Each f As String In List
                        If Main.DMXFixturelist.Contains(f) Then Main.DMXFixturelist.Remove(f)
                        DeleteFixtureFromDisc.DeleteFixture(f)
                    Next
                    Main.FixtureListChanged()
                    FixtureListChanged()
                End If
                SelectedFixture = ""
            ElseIf Ret = DialogResult.No Or DialogResult.Cancel Then
                Exit Sub
            End If

        End If
        pbGrid.Focus()

    End Sub

    Private Sub btn90CW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn90CW.Click
        m_newfixture.Rotate90CW()
        ' A 90-degree turn swaps the grid's pixel size and the cell counts together, and
        ' CreateGrid rebuilds the background bitmap at the new size. A 201x121 grid becomes
        ' 121x201.
        pbGrid.Size = New Size(pbGrid.Size.Height, pbGrid.Size.Width)
        Dim temp As Integer = FixtureWidth
        FixtureWidth = FixtureHeight
        FixtureHeight = temp
        CreateGrid()

        pbGrid.Refresh()
        pbGrid.Focus()
    End Sub

    Private Sub btnCCW90_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCCW90.Click
        m_newfixture.Rotate90CCW()
        pbGrid.Size = New Size(pbGrid.Size.Height, pbGrid.Size.Width)
        Dim temp As Integer = FixtureWidth
        FixtureWidth = FixtureHeight
        FixtureHeight = temp
        CreateGrid()

        pbGrid.Refresh()
        pbGrid.Focus()
    End Sub

    Private Sub btnMirrHor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMirrHor.Click

        ' Mirroring keeps the dimensions, so only a repaint is needed.
        m_newfixture.MirrorHorizontal()
        pbGrid.Refresh()

        pbGrid.Focus()
    End Sub

    Private Sub btnMirrVert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMirrVert.Click
        m_newfixture.MirrorVertical()
        pbGrid.Refresh()

        pbGrid.Focus()
    End Sub

    Private Sub pbColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbColor.Click
        ColorDialog.ShowDialog()
        ' ColorDialog.Color is taken once the dialog closes and the fixture image is re-rendered
        ' at grid scale so the new colour shows.
        m_newfixture.FixtureColor = ColorDialog.Color
        pbColor.BackColor = m_newfixture.FixtureColor
        m_newfixture.Refresh(True, m_tempgridspace, False)
        pbGrid.Refresh()
        pbGrid.Focus()
    End Sub

    ''' <summary>
    ''' Arrow keys move the selection like a reading cursor that wraps. Up and Down move through
    ''' columns and Left and Right move through rows; at the first or last cell the selection stays
    ''' put. The cell count is pbGrid's size divided by the cell size, so a 201-pixel side gives
    ''' 10.05, and 11 exceeds it while 10 does not.
    ''' </summary>
    Private Sub pbgrid_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles pbGrid.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                m_selposY -= 1
                If m_selposY < 1 Then
                    ' When a Double is assigned to the Integer it is rounded, so 201 / 20 becomes
                    ' the last cell, 10.
                    m_selposY = pbGrid.Size.Height / m_tempgridspace
                    m_selposX -= 1
                    If m_selposX < 1 Then
                        m_selposY = 1
                        m_selposX = 1
                    End If
                End If

            Case Keys.Down
                m_selposY += 1
                If m_selposY > pbGrid.Size.Height / m_tempgridspace Then
                    m_selposY = 1
                    m_selposX += 1
                    If m_selposX > pbGrid.Size.Width / m_tempgridspace Then
                        m_selposY = pbGrid.Size.Height / m_tempgridspace
                        m_selposX = pbGrid.Size.Width / m_tempgridspace
                    End If
                End If

            Case Keys.Left
                m_selposX -= 1
                If m_selposX < 1 Then
                    m_selposX = pbGrid.Size.Width / m_tempgridspace
                    m_selposY -= 1
                    If m_selposY < 1 Then
                        m_selposY = 1
                        m_selposX = 1
                    End If
                End If

            Case Keys.Right
                m_selposX += 1
                If m_selposX > pbGrid.Size.Width / m_tempgridspace Then
                    m_selposX = 1
                    m_selposY += 1
                    If m_selposY > pbGrid.Size.Height / m_tempgridspace Then
                        m_selposY = pbGrid.Size.Height / m_tempgridspace
                        m_selposX = pbGrid.Size.Width / m_tempgridspace
                    End If
                End If

            ' Enter writes the selected cell, like a click. Here the channel count passed is
            ' m_IDoffset for each mode, apart from RGB with an offset of 1, which gives 1.
            Case Keys.Enter

                Dim pixelKey As String = m_selposX & "," & m_selposY
                Dim currentpos As New Point(m_selposX, m_selposY)
                Dim inv As Integer = 0
                Dim add As Integer = m_IDoffset

                If RB1.Checked Then
                    inv = 0
                    If m_IDoffset = 1 Then add = 1
                End If
                If RB2.Checked Then
                    inv = 1
                    add = m_IDoffset
                End If
                If RB3.Checked Then
                    inv = 2
                    add = m_IDoffset
                End If
                If RB0.Checked Then
                    inv = -1
                    add = m_IDoffset
                End If

                m_newfixture.SetPixelInfo(pixelKey, m_IDindex, inv, add)
                pbGrid.Refresh()

                ' Same advance-and-limit rule as the mouse handlers. Above 512 the counter resets
                ' to 1 and the handler exits before the status labels are refreshed.
                If m_newfixture.isActive(pixelKey) Then
                    If cbxAutoIncr.Checked Then
                        m_IDindex += m_IDoffset + m_IDGap
                    End If

                    If m_IDindex > 512 Then
                        MsgBox.Show("DMX Universe Full!")

                        m_IDindex = 1
                        Exit Sub
                    Else
                        txtID.Text = m_IDindex
                    End If
                End If

        End Select
        Dim selectionKey As String = m_selposX & "," & m_selposY
        XStripStatusLabel.Text = "X: " & m_selposX
        YStripStatusLabel.Text = "Y: " & m_selposY

        If m_newfixture.IsDMXFixture Then
            CHIDStripStatusLabel.Text = "Ch ID: " & m_newfixture.GetIDfromPixelInfo(selectionKey)
            ' The result of GetINVfromPixelInfo is used as a Boolean here, while pbGrid_MouseMove
            ' compares it with mode strings such as "0" and "2".
            If m_newfixture.GetINVfromPixelInfo(selectionKey) Then
                CHINVStripStatusLabel.Text = "Ch INV: CMY"
            Else
                CHINVStripStatusLabel.Text = "Ch INV: RGB"
            End If
        End If
        pbGrid.Refresh()


    End Sub

    Private Sub pbGrid_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbGrid.MouseEnter

    End Sub

    ''' <summary>
    ''' Toggles the DMX-order overlay and re-renders the fixture image at grid scale, because the
    ''' overlay is part of the fixture's image and not of the grid bitmap.
    ''' </summary>
    Private Sub cbxDMXOrder_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxDMXOrder.CheckedChanged
        If cbxDMXOrder.Checked = True Then
            m_newfixture.ShowDMXOrder = True
            m_newfixture.Refresh(True, m_tempgridspace, False)
            pbGrid.Refresh()
        Else
            m_newfixture.ShowDMXOrder = False
            m_newfixture.Refresh(True, m_tempgridspace, False)
            pbGrid.Refresh()
        End If
    End Sub

    Private Sub txtChCount_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtChCount.TextChanged
        If IsNumeric(txtChCount.Text) Then
            ' The channel count can be set by hand, replacing the pixels × offset value set in
            ' NewFixture. Non-numeric text is ignored.
            m_newfixture.DMXChannelCount = txtChCount.Text
        End If
    End Sub
    Private Sub CloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        Me.Close()
    End Sub


    Private Sub ImportpbxToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportpbxToolStripMenuItem.Click
        LoadFixtureFromDisc.LoadFromFile()
    End Sub

    Private Sub ExportpbxToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportpbxToolStripMenuItem.Click
        SaveFixtureToDisc.SaveFixtureToFile(m_newfixture)
    End Sub


    Private Sub NewFixtureToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewFixtureToolStripMenuItem.Click
        WindowNewFixture.ShowDialog()
    End Sub


    Private Sub trvFixtures_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trvFixtures.AfterSelect
        SelectedFixture = e.Node.Name
    End Sub

    ''' <summary>
    ''' Treats the entry as a percentage of the cell count. For example, 250 on a 10x4 fixture gives
    ''' a drawing size of 25x10.
    ''' </summary>
    Private Sub txtSize_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSize.TextChanged
        If IsNumeric(txtSize.Text) Then
            m_newfixture.InitDrawingSizeWidth = CInt((m_newfixture.Size.Width * CDbl(txtSize.Text) / 100))
            m_newfixture.InitDrawingSizeHeight = CInt((m_newfixture.Size.Height * CDbl(txtSize.Text) / 100))
        End If
    End Sub

    Private Sub txtAngle_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAngle.TextChanged
        If IsNumeric(txtAngle.Text) Then
            m_newfixture.Rotation = CDbl(txtAngle.Text)
        End If
    End Sub

    ''' <summary>
    ''' A numeric gap takes effect for the next advance straight away, without turning
    ''' auto-increment off and on again.
    ''' </summary>
    Private Sub txtGap_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGap.TextChanged
        If IsNumeric(txtGap.Text) Then m_IDGap = CInt(txtGap.Text)
    End Sub

    Private Sub btnStaticDMXValues_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStaticDMXValues.Click
        ' The dialog edits the fixture's current static values, and they are replaced only when it
        ' closes with OK.
        Dim Dlg As New WindowStaticDMXValuesEditor(m_newfixture.StaticDMXValues)
        If Dlg.ShowDialog = DialogResult.OK Then
            m_newfixture.StaticDMXValues = Dlg.StaticDMXValues
        End If
    End Sub
End Class
