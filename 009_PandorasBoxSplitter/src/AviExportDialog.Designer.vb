<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AviExportDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblAspect = New System.Windows.Forms.Label()
        Me.cmbFrameRate = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblFrameCount = New System.Windows.Forms.Label()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.cmbFormat = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblAspect
        '
        Me.lblAspect.AutoSize = True
        Me.lblAspect.Location = New System.Drawing.Point(13, 17)
        Me.lblAspect.Name = "lblAspect"
        Me.lblAspect.Size = New System.Drawing.Size(65, 13)
        Me.lblAspect.TabIndex = 28
        Me.lblAspect.Text = "Frame Rate:"
        '
        'cmbFrameRate
        '
        Me.cmbFrameRate.FormattingEnabled = True
        Me.cmbFrameRate.Items.AddRange(New Object() {"24", "25", "30", "50", "60"})
        Me.cmbFrameRate.Location = New System.Drawing.Point(83, 14)
        Me.cmbFrameRate.Name = "cmbFrameRate"
        Me.cmbFrameRate.Size = New System.Drawing.Size(41, 21)
        Me.cmbFrameRate.TabIndex = 27
        Me.cmbFrameRate.Text = "25"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 68)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(71, 13)
        Me.Label3.TabIndex = 33
        Me.Label3.Text = "Total Frames:"
        '
        'lblFrameCount
        '
        Me.lblFrameCount.AutoSize = True
        Me.lblFrameCount.Location = New System.Drawing.Point(84, 68)
        Me.lblFrameCount.Name = "lblFrameCount"
        Me.lblFrameCount.Size = New System.Drawing.Size(34, 13)
        Me.lblFrameCount.TabIndex = 34
        Me.lblFrameCount.Text = "count"
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(34, 100)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(102, 23)
        Me.btnStart.TabIndex = 37
        Me.btnStart.Text = "Start Export"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'cmbFormat
        '
        Me.cmbFormat.FormattingEnabled = True
        Me.cmbFormat.Items.AddRange(New Object() {"RGBA32bit", "RGB24bit", "RGB555", "RGB565", "YUY2", "UYVY", "IYUV"})
        Me.cmbFormat.Location = New System.Drawing.Point(83, 41)
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.Size = New System.Drawing.Size(76, 21)
        Me.cmbFormat.TabIndex = 41
        Me.cmbFormat.Text = "RGBA32bit"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 44)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 40
        Me.Label1.Text = "Format"
        '
        'AVI_Exporter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(171, 136)
        Me.Controls.Add(Me.cmbFormat)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.lblFrameCount)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblAspect)
        Me.Controls.Add(Me.cmbFrameRate)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximumSize = New System.Drawing.Size(177, 160)
        Me.MinimumSize = New System.Drawing.Size(177, 160)
        Me.Name = "AVI_Exporter"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "AVI Export Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblAspect As System.Windows.Forms.Label
    Friend WithEvents cmbFrameRate As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblFrameCount As System.Windows.Forms.Label
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents cmbFormat As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
