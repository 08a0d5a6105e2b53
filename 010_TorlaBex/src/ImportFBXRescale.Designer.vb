<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImportFBXRescale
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
      Me.numNX = New System.Windows.Forms.NumericUpDown()
      Me.Label2 = New System.Windows.Forms.Label()
      Me.btnOk = New System.Windows.Forms.Button()
      Me.Button1 = New System.Windows.Forms.Button()
      CType(Me.numNX, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.SuspendLayout()
      '
      'numNX
      '
      Me.numNX.BackColor = System.Drawing.SystemColors.Window
      Me.numNX.DecimalPlaces = 2
      Me.numNX.Location = New System.Drawing.Point(87, 7)
      Me.numNX.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
      Me.numNX.Minimum = New Decimal(New Integer() {1, 0, 0, 458752})
      Me.numNX.Name = "numNX"
      Me.numNX.Size = New System.Drawing.Size(61, 20)
      Me.numNX.TabIndex = 46
      Me.numNX.Value = New Decimal(New Integer() {100, 0, 0, 0})
      '
      'Label2
      '
      Me.Label2.AutoSize = True
      Me.Label2.BackColor = System.Drawing.SystemColors.Control
      Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
      Me.Label2.Location = New System.Drawing.Point(48, 9)
      Me.Label2.Name = "Label2"
      Me.Label2.Size = New System.Drawing.Size(39, 13)
      Me.Label2.TabIndex = 50
      Me.Label2.Text = "Resize"
      '
      'btnOk
      '
      Me.btnOk.BackColor = System.Drawing.SystemColors.Control
      Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.btnOk.ForeColor = System.Drawing.SystemColors.ControlText
      Me.btnOk.Location = New System.Drawing.Point(17, 42)
      Me.btnOk.Name = "btnOk"
      Me.btnOk.Size = New System.Drawing.Size(81, 23)
      Me.btnOk.TabIndex = 52
      Me.btnOk.Text = "OK"
      Me.btnOk.UseVisualStyleBackColor = False
      '
      'Button1
      '
      Me.Button1.BackColor = System.Drawing.SystemColors.Control
      Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.Button1.ForeColor = System.Drawing.SystemColors.ControlText
      Me.Button1.Location = New System.Drawing.Point(104, 42)
      Me.Button1.Name = "Button1"
      Me.Button1.Size = New System.Drawing.Size(81, 23)
      Me.Button1.TabIndex = 59
      Me.Button1.Text = "Cancel"
      Me.Button1.UseVisualStyleBackColor = False
      '
      'ImportFBXRescale
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.BackColor = System.Drawing.SystemColors.Control
      Me.ClientSize = New System.Drawing.Size(202, 76)
      Me.Controls.Add(Me.Button1)
      Me.Controls.Add(Me.btnOk)
      Me.Controls.Add(Me.Label2)
      Me.Controls.Add(Me.numNX)
      Me.ForeColor = System.Drawing.SystemColors.ControlText
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
      Me.Name = "ImportFBXRescale"
      Me.Text = "FBX SDK Re-Size Option"
      Me.TopMost = True
      CType(Me.numNX, System.ComponentModel.ISupportInitialize).EndInit()
      Me.ResumeLayout(False)
      Me.PerformLayout()

   End Sub
   Friend WithEvents numNX As System.Windows.Forms.NumericUpDown
   Friend WithEvents Label2 As System.Windows.Forms.Label
   Friend WithEvents btnOk As System.Windows.Forms.Button
   Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
