<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExportAviDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExportAviDialog))
        Me.lblAspect = New System.Windows.Forms.Label()
        Me.cmbFrameRate = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblFrameCount = New System.Windows.Forms.Label()
        Me.txtFile = New System.Windows.Forms.TextBox()
        Me.btnFile = New System.Windows.Forms.Button()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbFormat = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'lblAspect
        '
        Me.lblAspect.AutoSize = True
        Me.lblAspect.Location = New System.Drawing.Point(13, 62)
        Me.lblAspect.Name = "lblAspect"
        Me.lblAspect.Size = New System.Drawing.Size(65, 13)
        Me.lblAspect.TabIndex = 28
        Me.lblAspect.Text = "Frame Rate:"
        '
        'cmbFrameRate
        '
        Me.cmbFrameRate.FormattingEnabled = True
        Me.cmbFrameRate.Items.AddRange(New Object() {"23.976", "24", "25", "29", "29.97", "30", "50", "59.94", "60", "100", "120"})
        Me.cmbFrameRate.Location = New System.Drawing.Point(84, 59)
        Me.cmbFrameRate.Name = "cmbFrameRate"
        Me.cmbFrameRate.Size = New System.Drawing.Size(41, 21)
        Me.cmbFrameRate.TabIndex = 27
        Me.cmbFrameRate.Text = "25"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 91)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(71, 13)
        Me.Label3.TabIndex = 33
        Me.Label3.Text = "Total Frames:"
        '
        'lblFrameCount
        '
        Me.lblFrameCount.AutoSize = True
        Me.lblFrameCount.Location = New System.Drawing.Point(83, 91)
        Me.lblFrameCount.Name = "lblFrameCount"
        Me.lblFrameCount.Size = New System.Drawing.Size(34, 13)
        Me.lblFrameCount.TabIndex = 34
        Me.lblFrameCount.Text = "count"
        '
        'txtFile
        '
        Me.txtFile.Location = New System.Drawing.Point(83, 6)
        Me.txtFile.Name = "txtFile"
        Me.txtFile.Size = New System.Drawing.Size(120, 20)
        Me.txtFile.TabIndex = 35
        '
        'btnFile
        '
        Me.btnFile.Location = New System.Drawing.Point(209, 4)
        Me.btnFile.Name = "btnFile"
        Me.btnFile.Size = New System.Drawing.Size(32, 23)
        Me.btnFile.TabIndex = 36
        Me.btnFile.Text = "..."
        Me.btnFile.UseVisualStyleBackColor = True
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(74, 125)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(102, 23)
        Me.btnStart.TabIndex = 37
        Me.btnStart.Text = "Start Export"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 9)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(57, 13)
        Me.Label5.TabIndex = 40
        Me.Label5.Text = "File Name:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 35)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 39
        Me.Label1.Text = "Format"
        '
        'cmbFormat
        '
        Me.cmbFormat.FormattingEnabled = True
        Me.cmbFormat.Items.AddRange(New Object() {"RGBA32bit", "RGB24bit", "RGB555", "RGB565", "YUY2(4:2:2)", "UYVY(4:2:2)", "IYUV(4:2:0)"})
        Me.cmbFormat.Location = New System.Drawing.Point(83, 32)
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.Size = New System.Drawing.Size(76, 21)
        Me.cmbFormat.TabIndex = 39
        Me.cmbFormat.Text = "RGBA32bit"
        '
        'ExportAviDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(250, 163)
        Me.Controls.Add(Me.cmbFormat)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.txtFile)
        Me.Controls.Add(Me.btnFile)
        Me.Controls.Add(Me.lblFrameCount)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblAspect)
        Me.Controls.Add(Me.cmbFrameRate)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(256, 187)
        Me.MinimumSize = New System.Drawing.Size(256, 187)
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
    Friend WithEvents txtFile As System.Windows.Forms.TextBox
    Friend WithEvents btnFile As System.Windows.Forms.Button
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbFormat As System.Windows.Forms.ComboBox
End Class
