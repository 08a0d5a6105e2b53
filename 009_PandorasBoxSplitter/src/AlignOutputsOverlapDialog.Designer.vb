<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AlignOutputsOverlapDialog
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
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.numX = New System.Windows.Forms.NumericUpDown()
        Me.numY = New System.Windows.Forms.NumericUpDown()
        Me.numH = New System.Windows.Forms.NumericUpDown()
        Me.numW = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.numOverlap = New System.Windows.Forms.NumericUpDown()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbMode = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.numCount = New System.Windows.Forms.NumericUpDown()
        Me.Label7 = New System.Windows.Forms.Label()
        CType(Me.numX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numH, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numW, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numOverlap, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblAspect
        '
        Me.lblAspect.AutoSize = True
        Me.lblAspect.Location = New System.Drawing.Point(13, 17)
        Me.lblAspect.Name = "lblAspect"
        Me.lblAspect.Size = New System.Drawing.Size(45, 13)
        Me.lblAspect.TabIndex = 28
        Me.lblAspect.Text = "Start:  X"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 43)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(30, 13)
        Me.Label3.TabIndex = 33
        Me.Label3.Text = "Size:"
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(64, 166)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(102, 23)
        Me.btnStart.TabIndex = 37
        Me.btnStart.Text = "Align"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'numX
        '
        Me.numX.Location = New System.Drawing.Point(64, 15)
        Me.numX.Maximum = New Decimal(New Integer() {65536, 0, 0, 0})
        Me.numX.Name = "numX"
        Me.numX.Size = New System.Drawing.Size(59, 20)
        Me.numX.TabIndex = 38
        '
        'numY
        '
        Me.numY.Location = New System.Drawing.Point(154, 15)
        Me.numY.Maximum = New Decimal(New Integer() {65536, 0, 0, 0})
        Me.numY.Name = "numY"
        Me.numY.Size = New System.Drawing.Size(59, 20)
        Me.numY.TabIndex = 39
        '
        'numH
        '
        Me.numH.Location = New System.Drawing.Point(154, 41)
        Me.numH.Maximum = New Decimal(New Integer() {65536, 0, 0, 0})
        Me.numH.Name = "numH"
        Me.numH.Size = New System.Drawing.Size(59, 20)
        Me.numH.TabIndex = 41
        Me.numH.Value = New Decimal(New Integer() {1080, 0, 0, 0})
        '
        'numW
        '
        Me.numW.Location = New System.Drawing.Point(64, 41)
        Me.numW.Maximum = New Decimal(New Integer() {65536, 0, 0, 0})
        Me.numW.Name = "numW"
        Me.numW.Size = New System.Drawing.Size(59, 20)
        Me.numW.TabIndex = 40
        Me.numW.Value = New Decimal(New Integer() {1920, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(134, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(14, 13)
        Me.Label1.TabIndex = 42
        Me.Label1.Text = "Y"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(133, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(15, 13)
        Me.Label2.TabIndex = 43
        Me.Label2.Text = "H"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(43, 43)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(18, 13)
        Me.Label4.TabIndex = 44
        Me.Label4.Text = "W"
        '
        'numOverlap
        '
        Me.numOverlap.DecimalPlaces = 2
        Me.numOverlap.Location = New System.Drawing.Point(64, 120)
        Me.numOverlap.Name = "numOverlap"
        Me.numOverlap.Size = New System.Drawing.Size(59, 20)
        Me.numOverlap.TabIndex = 46
        Me.numOverlap.Value = New Decimal(New Integer() {25, 0, 0, 0})
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(13, 122)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(47, 13)
        Me.Label6.TabIndex = 45
        Me.Label6.Text = "Overlap:"
        '
        'cmbMode
        '
        Me.cmbMode.FormattingEnabled = True
        Me.cmbMode.Items.AddRange(New Object() {"Horizontal Align", "Vertical Align"})
        Me.cmbMode.Location = New System.Drawing.Point(64, 67)
        Me.cmbMode.Name = "cmbMode"
        Me.cmbMode.Size = New System.Drawing.Size(102, 21)
        Me.cmbMode.TabIndex = 47
        Me.cmbMode.Text = "Horizontal Align"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 70)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(37, 13)
        Me.Label5.TabIndex = 48
        Me.Label5.Text = "Mode:"
        '
        'numCount
        '
        Me.numCount.Location = New System.Drawing.Point(64, 94)
        Me.numCount.Maximum = New Decimal(New Integer() {65536, 0, 0, 0})
        Me.numCount.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numCount.Name = "numCount"
        Me.numCount.Size = New System.Drawing.Size(59, 20)
        Me.numCount.TabIndex = 50
        Me.numCount.Value = New Decimal(New Integer() {6, 0, 0, 0})
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(13, 96)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(38, 13)
        Me.Label7.TabIndex = 49
        Me.Label7.Text = "Count:"
        '
        'AlignOutputsOverlap
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(229, 201)
        Me.Controls.Add(Me.numCount)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cmbMode)
        Me.Controls.Add(Me.numOverlap)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.numH)
        Me.Controls.Add(Me.numW)
        Me.Controls.Add(Me.numY)
        Me.Controls.Add(Me.numX)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblAspect)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximumSize = New System.Drawing.Size(300, 240)
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "AlignOutputsOverlap"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Align Outputs with Overlap"
        CType(Me.numX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numH, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numW, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numOverlap, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblAspect As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents numX As System.Windows.Forms.NumericUpDown
    Friend WithEvents numY As System.Windows.Forms.NumericUpDown
    Friend WithEvents numH As System.Windows.Forms.NumericUpDown
    Friend WithEvents numW As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents numOverlap As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmbMode As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents numCount As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label7 As System.Windows.Forms.Label
End Class
