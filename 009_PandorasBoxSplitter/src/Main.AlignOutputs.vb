' Adds groups of output screens in four layout modes, and also holds several toolbar and menu
' handlers plus form disposal. Each layout routine shows its own dialog and does nothing unless
' the user confirms with OK. For each screen it creates an OutputScreen with the current ScreenId,
' sets its location and size, and calls CalculateRegions. It then adds the screen to
' ScreenCollection under the id as a string key, refreshes the combo box, repaints the form and
' increments ScreenId. The fit-screen and overlap routines also store the chosen size in the
' shared CreateSize field.
Partial Public Class Main
    Inherits System.Windows.Forms.Form


    'Required by the Windows Form Designer

    Private Sub AlignOutputsCountToFitScreen()

        Dim dialog As AlignOutputDialog = New AlignOutputDialog()
        If dialog.ShowDialog = DialogResult.OK Then
            For YIndex = 0 To dialog.CountY - 1
                For Index = 0 To dialog.CountX - 1
                    Dim outp As OutputScreen = New OutputScreen(ScreenId)
                    ' Spaces the columns so the first starts at the left edge and the last ends at
                    ' the right edge. For example, a width of 1920, screens 640 wide and CountX 3
                    ' give a step of 960 - 320 = 640, so x is 0, 640 and 1280.
                    Dim x As Double = 0.0 + Index * (ScreenSize.Width / (dialog.CountX - 1) - (dialog.ScreenWidth / (dialog.CountX - 1)))
                    Dim y As Double = 0.0 + YIndex * (ScreenSize.Height / (dialog.CountY - 1) - (dialog.ScreenHeight / (dialog.CountY - 1)))

                    ' With a single column, the Double divisions above divide by zero and give a
                    ' non-finite value, so the position is forced to 0 here. The same applies to a
                    ' single row below.
                    If dialog.CountX = 1 Then
                        x = 0
                    End If
                    If dialog.CountY = 1 Then
                        y = 0
                    End If


                    outp.Size = New Size(dialog.ScreenWidth, dialog.ScreenHeight)
                    ' Point takes integers, so the Double coordinates are rounded by VB's implicit
                    ' conversion.
                    outp.Location = New Point(x, y)
                    outp.CalculateRegions()

                    ' ScreenCollection is keyed by the id string, so a repeated key would make Add
                    ' throw. Incrementing ScreenId after each add gives the next screen a fresh
                    ' key.
                    ScreenCollection.Add(outp, ScreenId.ToString(), Nothing, Nothing)
                    UpdateCombobox()
                    Me.Invalidate()
                    ScreenId += 1


                Next
            Next

        End If
    End Sub
    Private Sub AlignPanorama()

        Dim dialog As AlignOutputsPanoramaDialog = New AlignOutputsPanoramaDialog()
        If dialog.ShowDialog = DialogResult.OK Then
            For Index = 0 To dialog.Count - 1
                Dim outp As OutputScreen = New OutputScreen(ScreenId)
                Dim x As Double
                Dim y As Double
                Dim sizex As Double = ScreenSize.Width
                Dim sizey As Double = ScreenSize.Height
                ' Mode is compared against literal strings. If neither matches, x and y stay 0 and
                ' the screen covers the full ScreenSize.
                If dialog.Mode = "Horizontal Align" Then
                    ' Splits the canvas into equal strips and widens each by Overlap pixels. For
                    ' example, a width of 1920 and Count 4 give x = 0, 480, 960, 1440, with each
                    ' strip 480 + Overlap wide.
                    x = (Index * ScreenSize.Width) / dialog.Count
                    sizex = ScreenSize.Width / dialog.Count + dialog.Overlap
                    y = 0
                ElseIf dialog.Mode = "Vertical Align" Then
                    y = (Index * ScreenSize.Height) / dialog.Count
                    sizey = ScreenSize.Height / dialog.Count + dialog.Overlap
                    x = 0
                End If
                outp.Location = New Point(x, y)
                outp.Size = New Size(sizex, sizey)
                outp.CalculateRegions()

                ScreenCollection.Add(outp, ScreenId.ToString(), Nothing, Nothing)
                UpdateCombobox()
                Me.Invalidate()
                ScreenId += 1

            Next

        End If
    End Sub

    Private Sub AlignOutputsToFitScreen()

        Dim dialog As AlignOutputsDialog = New AlignOutputsDialog()
        If dialog.ShowDialog = DialogResult.OK Then
            CreateSize = New Size(dialog.ScreenWidth, dialog.ScreenHeight)
            For Index = 0 To dialog.Count - 1
                Dim outp As OutputScreen = New OutputScreen(ScreenId)
                Dim x As Double
                Dim y As Double
                If dialog.Mode = "Horizontal Align" Then
                    ' Uses the same edge-to-edge spacing as the grid layout, but offset by StartX.
                    ' Here Count 1 is not special-cased.
                    x = dialog.StartX + Index * (ScreenSize.Width / (dialog.Count - 1) - (dialog.ScreenWidth / (dialog.Count - 1)))
                    y = dialog.StartY
                ElseIf dialog.Mode = "Vertical Align" Then
                    x = dialog.StartX
                    y = dialog.StartY + Index * (ScreenSize.Height / (dialog.Count - 1) - (dialog.ScreenHeight / (dialog.Count - 1)))
                End If
                outp.Location = New Point(x, y)
                outp.Size = New Size(CreateSize.Width, CreateSize.Height)
                outp.CalculateRegions()

                ScreenCollection.Add(outp, ScreenId.ToString(), Nothing, Nothing)
                UpdateCombobox()
                Me.Invalidate()
                ScreenId += 1
            Next

        End If
    End Sub

    Private Sub AlignOutputsWithOverlap()

        Dim dialog As AlignOutputsOverlapDialog = New AlignOutputsOverlapDialog()
        If dialog.ShowDialog = DialogResult.OK Then
            CreateSize = New Size(dialog.ScreenWidth, dialog.ScreenHeight)
            Dim LastX As Double = dialog.StartX
            Dim LastY As Double = dialog.StartY
            For Index = 0 To dialog.Count - 1
                Dim outp As OutputScreen = New OutputScreen(ScreenId)
                ' The first screen stays at StartX/StartY, and each later one advances from the
                ' previous position.
                If Index > 0 Then
                    If dialog.Mode = "Horizontal Align" Then
                        ' Overlap is a percentage of the screen size. For example, a width of 800
                        ' and an Overlap of 25 step by 800 * 75 / 100 = 600.
                        LastX = LastX + (dialog.ScreenWidth * (100 - dialog.Overlap)) / 100
                    ElseIf dialog.Mode = "Vertical Align" Then
                        LastY = LastY + (dialog.ScreenHeight * (100 - dialog.Overlap)) / 100
                    End If

                End If
                outp.Location = New Point(LastX, LastY)
                outp.Size = New Size(CreateSize.Width, CreateSize.Height)
                outp.CalculateRegions()

                ScreenCollection.Add(outp, ScreenId.ToString(), Nothing, Nothing)
                UpdateCombobox()
                Me.Invalidate()
                ScreenId += 1
            Next

        End If
    End Sub

    Private Sub OverrideMpegSizeLimitsToolStripMenuItem_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OverrideMpegSizeLimitsToolStripMenuItem.CheckedChanged
        ' The flag only follows the menu check while the form is visible, so check changes made
        ' while it is hidden leave overrideMpegSize untouched.
        If Me.Visible Then

            If OverrideMpegSizeLimitsToolStripMenuItem.Checked Then
                overrideMpegSize = True
            Else
                overrideMpegSize = False
            End If
        End If
    End Sub

    Private Sub ExportImageSequenceMultiBatchModeToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExportImageSequenceMultiBatchModeToolStripMenuItem.Click
        ' Multi-batch mode refuses to start until a project has been saved or loaded in this
        ' session.
        If Not m_ProjectLoadedOrSaved Then
            Sellaza.Tools.Ui.MsgBox.Show("Please save or load project first before running Multi-Batch mode", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If

        Dim batchDialog As New MultiBatchInstanceDialog
        batchDialog.ShowDialog()

    End Sub

    Private Sub ResizeToolStripButton_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ResizeToolStripButton.CheckedChanged
        If (ResizeToolStripButton.Checked) Then
            RszHeightToolStripTextBox.Enabled = True
            RszWidthToolStripTextBox.Enabled = True
            lblHeightToolStripLabel.Enabled = True
            lblWidthToolStripLabel.Enabled = True
        Else
            RszHeightToolStripTextBox.Enabled = False
            RszWidthToolStripTextBox.Enabled = False
            lblHeightToolStripLabel.Enabled = False
            lblWidthToolStripLabel.Enabled = False
        End If

        ' The combo box index is zero-based, while the VB Collection is one-based, hence the +1.
        ' Using And means all three conditions are evaluated every time.
        If ComboBox1.Items.Count > 0 And ComboBox1.SelectedIndex >= 0 And Me.ScreenCollection.Count >= ComboBox1.SelectedIndex + 1 Then
            Dim Screen As OutputScreen = ScreenCollection.Item(ComboBox1.SelectedIndex + 1)
            ' Only the currently selected screen receives the new resize setting.
            Screen.EnableResize = ResizeToolStripButton.Checked
        End If
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block ensures the base form is disposed even if disposing the components
        ' throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
