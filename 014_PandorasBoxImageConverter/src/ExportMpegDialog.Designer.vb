<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExportMpegDialog
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtFile = New System.Windows.Forms.TextBox()
        Me.btnFile = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbMode = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbAlphaMode = New System.Windows.Forms.ComboBox()
        Me.lblAspect = New System.Windows.Forms.Label()
        Me.cmbFrameRate = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblFrameCount = New System.Windows.Forms.Label()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 9)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "File Name:"
        '
        'txtFile
        '
        Me.txtFile.Location = New System.Drawing.Point(83, 6)
        Me.txtFile.Name = "txtFile"
        Me.txtFile.Size = New System.Drawing.Size(120, 20)
        '
        'btnFile
        '
        Me.btnFile.Location = New System.Drawing.Point(209, 4)
        Me.btnFile.Name = "btnFile"
        Me.btnFile.Size = New System.Drawing.Size(32, 23)
        Me.btnFile.Text = "..."
        Me.btnFile.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 35)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Mode"
        '
        'cmbMode
        '
        Me.cmbMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMode.Items.AddRange(New Object() {"FFW", "RW", "PP"})
        Me.cmbMode.Location = New System.Drawing.Point(83, 32)
        Me.cmbMode.Name = "cmbMode"
        Me.cmbMode.Size = New System.Drawing.Size(76, 21)
        Me.cmbMode.SelectedIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 62)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Alpha:"
        '
        'cmbAlphaMode
        '
        Me.cmbAlphaMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAlphaMode.Items.AddRange(New Object() {"None", "Split", "TopBottom", "LeftRight", "TopBottomFull", "LeftRightFull"})
        Me.cmbAlphaMode.Location = New System.Drawing.Point(83, 59)
        Me.cmbAlphaMode.Name = "cmbAlphaMode"
        Me.cmbAlphaMode.Size = New System.Drawing.Size(100, 21)
        Me.cmbAlphaMode.SelectedIndex = 0
        '
        'lblAspect
        '
        Me.lblAspect.AutoSize = True
        Me.lblAspect.Location = New System.Drawing.Point(13, 89)
        Me.lblAspect.Name = "lblAspect"
        Me.lblAspect.Text = "Frame Rate:"
        '
        'cmbFrameRate
        '
        Me.cmbFrameRate.FormattingEnabled = True
        Me.cmbFrameRate.Items.AddRange(New Object() {"23.976", "24", "25", "29", "29.97", "30", "50", "59.94", "60", "100", "120"})
        Me.cmbFrameRate.Location = New System.Drawing.Point(84, 86)
        Me.cmbFrameRate.Name = "cmbFrameRate"
        Me.cmbFrameRate.Size = New System.Drawing.Size(55, 21)
        Me.cmbFrameRate.Text = "25"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 116)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Total Frames:"
        '
        'lblFrameCount
        '
        Me.lblFrameCount.AutoSize = True
        Me.lblFrameCount.Location = New System.Drawing.Point(83, 116)
        Me.lblFrameCount.Name = "lblFrameCount"
        Me.lblFrameCount.Text = "count"
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(74, 145)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(102, 23)
        Me.btnStart.Text = "Start Export"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'ExportMpegDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(250, 180)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label5, Me.txtFile, Me.btnFile, Me.Label1, Me.cmbMode, Me.Label2, Me.cmbAlphaMode, Me.lblAspect, Me.cmbFrameRate, Me.Label3, Me.lblFrameCount, Me.btnStart})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "MPEG_Exporter"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "MPEG Export Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtFile As System.Windows.Forms.TextBox
    Friend WithEvents btnFile As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbMode As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbAlphaMode As System.Windows.Forms.ComboBox
    Friend WithEvents lblAspect As System.Windows.Forms.Label
    Friend WithEvents cmbFrameRate As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblFrameCount As System.Windows.Forms.Label
    Friend WithEvents btnStart As System.Windows.Forms.Button
End Class
