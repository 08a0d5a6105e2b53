''' <summary>
''' The Quick Start Guide (btnHelp): the steps of the main window, in the order they are used.
''' </summary>
Public Class DeviceAlrinor3DDistoHelpDialog
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtGuide As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button

    Public Sub New()
        Me.txtGuide = New System.Windows.Forms.TextBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.SuspendLayout()

        Me.txtGuide.Multiline = True
        Me.txtGuide.ReadOnly = True
        Me.txtGuide.TabStop = False
        Me.txtGuide.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtGuide.Location = New System.Drawing.Point(12, 12)
        Me.txtGuide.Size = New System.Drawing.Size(456, 336)
        Me.txtGuide.Text = String.Join(vbCrLf & vbCrLf, New String() { _
            "1. Connect the instrument: pick or type its serial port under Port and press Connect.", _
            "2. Level it: Compensator On (or On Fine); Off switches the compensator off. GSI On / GSI Off switch the instrument's GSI output.", _
            "3. Laser On, then move the laser point with Up, Down, Left and Right. Fine and Coarse set the step.", _
            "4. Measure reads the point the laser hits: X, Y and Z in metres (1 m = 1 Unit), Pan and Tilt in degrees.", _
            "5. Calibration: measure the origin and press Set under Origin; measure a point on the positive X axis and press Set under Positive X Axis. Use Calibration gives every later point in that system.", _
            "6. Projector: measure the lens center, the image center and the left and right edges of the image and press Set in each group. Goto points the laser at a stored point (cover the lens before the View Point Goto).", _
            "7. Calculate FOV and Calculate Roll work out the projector's field of view and roll.", _
            "8. Enter the media server's IP, Site and Device and press Update PB to send viewpoint, target, FOV and roll.", _
            "9. Records: Add Line keeps the measured point, To ClipBoard copies it, x clears all records. Click a line and press Goto to point the laser at it.", _
            "10. File > Save Data and Load Data keep all points and settings in an XML file."})

        Me.btnOK.Text = "OK"
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(393, 356)
        Me.btnOK.Size = New System.Drawing.Size(75, 23)

        Me.AcceptButton = Me.btnOK
        Me.ClientSize = New System.Drawing.Size(480, 391)
        Me.Controls.Add(Me.txtGuide)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Quick Start Guide"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

End Class
