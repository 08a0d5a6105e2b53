<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExportUVTemplate
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.numNY = New System.Windows.Forms.NumericUpDown()
        Me.numNX = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.cbxLines = New System.Windows.Forms.CheckBox()
        Me.cbxDots = New System.Windows.Forms.CheckBox()
        Me.txtFile = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnFile = New System.Windows.Forms.Button()
        Me.cbxAlpha = New System.Windows.Forms.CheckBox()
        CType(Me.numNY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numNX, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'numNY
        '
        Me.numNY.BackColor = System.Drawing.SystemColors.Window
        Me.numNY.Location = New System.Drawing.Point(59, 58)
        Me.numNY.Maximum = New Decimal(New Integer() {8192, 0, 0, 0})
        Me.numNY.Minimum = New Decimal(New Integer() {128, 0, 0, 0})
        Me.numNY.Name = "numNY"
        Me.numNY.Size = New System.Drawing.Size(61, 20)
        Me.numNY.TabIndex = 47
        Me.numNY.Value = New Decimal(New Integer() {1024, 0, 0, 0})
        '
        'numNX
        '
        Me.numNX.BackColor = System.Drawing.SystemColors.Window
        Me.numNX.Location = New System.Drawing.Point(59, 32)
        Me.numNX.Maximum = New Decimal(New Integer() {8192, 0, 0, 0})
        Me.numNX.Minimum = New Decimal(New Integer() {128, 0, 0, 0})
        Me.numNX.Name = "numNX"
        Me.numNX.Size = New System.Drawing.Size(61, 20)
        Me.numNX.TabIndex = 46
        Me.numNX.Value = New Decimal(New Integer() {1024, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(12, 34)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 13)
        Me.Label2.TabIndex = 50
        Me.Label2.Text = "Width:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(12, 60)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 13)
        Me.Label1.TabIndex = 51
        Me.Label1.Text = "Height:"
        '
        'btnOk
        '
        Me.btnOk.BackColor = System.Drawing.SystemColors.Control
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOk.Location = New System.Drawing.Point(61, 97)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(81, 23)
        Me.btnOk.TabIndex = 52
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCancel.Location = New System.Drawing.Point(148, 97)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(81, 23)
        Me.btnCancel.TabIndex = 53
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'cbxLines
        '
        Me.cbxLines.AutoSize = True
        Me.cbxLines.BackColor = System.Drawing.SystemColors.Control
        Me.cbxLines.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxLines.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cbxLines.Location = New System.Drawing.Point(130, 32)
        Me.cbxLines.Name = "cbxLines"
        Me.cbxLines.Size = New System.Drawing.Size(85, 18)
        Me.cbxLines.TabIndex = 54
        Me.cbxLines.Text = "Draw Lines"
        Me.cbxLines.UseVisualStyleBackColor = False
        '
        'cbxDots
        '
        Me.cbxDots.AutoSize = True
        Me.cbxDots.BackColor = System.Drawing.SystemColors.Control
        Me.cbxDots.Checked = True
        Me.cbxDots.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxDots.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDots.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cbxDots.Location = New System.Drawing.Point(210, 32)
        Me.cbxDots.Name = "cbxDots"
        Me.cbxDots.Size = New System.Drawing.Size(82, 18)
        Me.cbxDots.TabIndex = 55
        Me.cbxDots.Text = "Draw Dots"
        Me.cbxDots.UseVisualStyleBackColor = False
        '
        'txtFile
        '
        Me.txtFile.Location = New System.Drawing.Point(59, 6)
        Me.txtFile.Name = "txtFile"
        Me.txtFile.Size = New System.Drawing.Size(178, 20)
        Me.txtFile.TabIndex = 56
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(12, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(26, 13)
        Me.Label3.TabIndex = 57
        Me.Label3.Text = "File:"
        '
        'btnFile
        '
        Me.btnFile.BackColor = System.Drawing.SystemColors.Control
        Me.btnFile.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnFile.Location = New System.Drawing.Point(243, 4)
        Me.btnFile.Name = "btnFile"
        Me.btnFile.Size = New System.Drawing.Size(36, 23)
        Me.btnFile.TabIndex = 58
        Me.btnFile.Text = "..."
        Me.btnFile.UseVisualStyleBackColor = False
        '
        'cbxAlpha
        '
        Me.cbxAlpha.AutoSize = True
        Me.cbxAlpha.BackColor = System.Drawing.SystemColors.Control
        Me.cbxAlpha.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxAlpha.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cbxAlpha.Location = New System.Drawing.Point(130, 60)
        Me.cbxAlpha.Name = "cbxAlpha"
        Me.cbxAlpha.Size = New System.Drawing.Size(59, 18)
        Me.cbxAlpha.TabIndex = 59
        Me.cbxAlpha.Text = "Alpha"
        Me.cbxAlpha.UseVisualStyleBackColor = False
        '
        'ExportUVTemplate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(291, 136)
        Me.Controls.Add(Me.cbxAlpha)
        Me.Controls.Add(Me.btnFile)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtFile)
        Me.Controls.Add(Me.cbxDots)
        Me.Controls.Add(Me.cbxLines)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.numNY)
        Me.Controls.Add(Me.numNX)
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "ExportUVTemplate"
        Me.Text = "Export UV Template"
        Me.TopMost = True
        CType(Me.numNY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numNX, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents numNY As System.Windows.Forms.NumericUpDown
    Friend WithEvents numNX As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents cbxLines As System.Windows.Forms.CheckBox
    Friend WithEvents cbxDots As System.Windows.Forms.CheckBox
    Friend WithEvents txtFile As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnFile As System.Windows.Forms.Button
    Friend WithEvents cbxAlpha As System.Windows.Forms.CheckBox
End Class
