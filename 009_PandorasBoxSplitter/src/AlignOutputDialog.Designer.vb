<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AlignOutputDialog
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
        Me.btnStart = New System.Windows.Forms.Button()
        Me.numCountX = New System.Windows.Forms.NumericUpDown()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.numCountY = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.numCountX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCountY, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(23, 74)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(102, 23)
        Me.btnStart.TabIndex = 37
        Me.btnStart.Text = "Align"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'numCountX
        '
        Me.numCountX.Location = New System.Drawing.Point(69, 12)
        Me.numCountX.Maximum = New Decimal(New Integer() {65536, 0, 0, 0})
        Me.numCountX.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numCountX.Name = "numCountX"
        Me.numCountX.Size = New System.Drawing.Size(59, 20)
        Me.numCountX.TabIndex = 46
        Me.numCountX.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(18, 14)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(48, 13)
        Me.Label6.TabIndex = 45
        Me.Label6.Text = "Count X:"
        '
        'numCountY
        '
        Me.numCountY.Location = New System.Drawing.Point(69, 38)
        Me.numCountY.Maximum = New Decimal(New Integer() {65536, 0, 0, 0})
        Me.numCountY.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numCountY.Name = "numCountY"
        Me.numCountY.Size = New System.Drawing.Size(59, 20)
        Me.numCountY.TabIndex = 50
        Me.numCountY.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(18, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 13)
        Me.Label1.TabIndex = 49
        Me.Label1.Text = "Count Y:"
        '
        'AlignOutputCount
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(149, 111)
        Me.Controls.Add(Me.numCountY)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.numCountX)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.btnStart)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximumSize = New System.Drawing.Size(300, 240)
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "AlignOutputCount"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Align Output Count"
        CType(Me.numCountX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCountY, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents numCountX As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents numCountY As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
