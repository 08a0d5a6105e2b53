<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WarperCustomSplit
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
      Me.numSplit = New System.Windows.Forms.NumericUpDown()
      Me.Label2 = New System.Windows.Forms.Label()
      Me.btnOk = New System.Windows.Forms.Button()
      Me.Button1 = New System.Windows.Forms.Button()
      Me.numPart = New System.Windows.Forms.NumericUpDown()
      Me.Label1 = New System.Windows.Forms.Label()
      Me.cbxMosaic = New System.Windows.Forms.CheckBox()
      CType(Me.numSplit, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.numPart, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.SuspendLayout()
      '
      'numSplit
      '
      Me.numSplit.BackColor = System.Drawing.SystemColors.Window
      Me.numSplit.Location = New System.Drawing.Point(83, 7)
      Me.numSplit.Maximum = New Decimal(New Integer() {32, 0, 0, 0})
      Me.numSplit.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
      Me.numSplit.Name = "numSplit"
      Me.numSplit.Size = New System.Drawing.Size(53, 20)
      Me.numSplit.TabIndex = 0
      Me.numSplit.Value = New Decimal(New Integer() {1, 0, 0, 0})
      '
      'Label2
      '
      Me.Label2.AutoSize = True
      Me.Label2.BackColor = System.Drawing.SystemColors.Control
      Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
      Me.Label2.Location = New System.Drawing.Point(17, 9)
      Me.Label2.Name = "Label2"
      Me.Label2.Size = New System.Drawing.Size(60, 13)
      Me.Label2.TabIndex = 50
      Me.Label2.Text = "Split Factor"
      '
      'btnOk
      '
      Me.btnOk.BackColor = System.Drawing.SystemColors.Control
      Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.btnOk.ForeColor = System.Drawing.SystemColors.ControlText
      Me.btnOk.Location = New System.Drawing.Point(10, 90)
      Me.btnOk.Name = "btnOk"
      Me.btnOk.Size = New System.Drawing.Size(81, 23)
      Me.btnOk.TabIndex = 4
      Me.btnOk.Text = "OK"
      Me.btnOk.UseVisualStyleBackColor = False
      '
      'Button1
      '
      Me.Button1.BackColor = System.Drawing.SystemColors.Control
      Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.Button1.ForeColor = System.Drawing.SystemColors.ControlText
      Me.Button1.Location = New System.Drawing.Point(97, 90)
      Me.Button1.Name = "Button1"
      Me.Button1.Size = New System.Drawing.Size(81, 23)
      Me.Button1.TabIndex = 5
      Me.Button1.Text = "Cancel"
      Me.Button1.UseVisualStyleBackColor = False
      '
      'numPart
      '
      Me.numPart.BackColor = System.Drawing.SystemColors.Window
      Me.numPart.Location = New System.Drawing.Point(83, 33)
      Me.numPart.Maximum = New Decimal(New Integer() {32, 0, 0, 0})
      Me.numPart.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
      Me.numPart.Name = "numPart"
      Me.numPart.Size = New System.Drawing.Size(53, 20)
      Me.numPart.TabIndex = 1
      Me.numPart.Value = New Decimal(New Integer() {1, 0, 0, 0})
      '
      'Label1
      '
      Me.Label1.AutoSize = True
      Me.Label1.BackColor = System.Drawing.SystemColors.Control
      Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
      Me.Label1.Location = New System.Drawing.Point(17, 35)
      Me.Label1.Name = "Label1"
      Me.Label1.Size = New System.Drawing.Size(26, 13)
      Me.Label1.TabIndex = 61
      Me.Label1.Text = "Part"
      '
      'cbxMosaic
      '
      Me.cbxMosaic.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.cbxMosaic.Location = New System.Drawing.Point(19, 58)
      Me.cbxMosaic.Name = "cbxMosaic"
      Me.cbxMosaic.Size = New System.Drawing.Size(159, 24)
      Me.cbxMosaic.TabIndex = 62
      Me.cbxMosaic.Text = "Mosaic / Streched Desktop"
      Me.cbxMosaic.UseVisualStyleBackColor = True
      '
      'WarperCustomSplit
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.BackColor = System.Drawing.SystemColors.Control
      Me.ClientSize = New System.Drawing.Size(187, 123)
      Me.Controls.Add(Me.cbxMosaic)
      Me.Controls.Add(Me.Label1)
      Me.Controls.Add(Me.numPart)
      Me.Controls.Add(Me.Button1)
      Me.Controls.Add(Me.btnOk)
      Me.Controls.Add(Me.Label2)
      Me.Controls.Add(Me.numSplit)
      Me.ForeColor = System.Drawing.SystemColors.ControlText
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
      Me.Name = "WarperCustomSplit"
      Me.Text = "Custom Split"
      Me.TopMost = True
      CType(Me.numSplit, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.numPart, System.ComponentModel.ISupportInitialize).EndInit()
      Me.ResumeLayout(False)
      Me.PerformLayout()

   End Sub
   Friend WithEvents numSplit As System.Windows.Forms.NumericUpDown
   Friend WithEvents Label2 As System.Windows.Forms.Label
   Friend WithEvents btnOk As System.Windows.Forms.Button
   Friend WithEvents Button1 As System.Windows.Forms.Button
   Friend WithEvents numPart As System.Windows.Forms.NumericUpDown
   Friend WithEvents Label1 As System.Windows.Forms.Label
   Friend WithEvents cbxMosaic As System.Windows.Forms.CheckBox
End Class
