<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MultiBatchInstanceDialog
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
        Me.components = New System.ComponentModel.Container
        Me.btnStart = New System.Windows.Forms.Button
        Me.numInstances = New System.Windows.Forms.NumericUpDown
        Me.Label6 = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.cbxOverwriteFilesOnBatch = New System.Windows.Forms.CheckBox
        Me.txtOutput = New System.Windows.Forms.TextBox
        Me.btnOutputFolder = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.tCheckProcesses = New System.Windows.Forms.Timer(Me.components)
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnSourceFolder = New System.Windows.Forms.Button
        Me.txtSource = New System.Windows.Forms.TextBox
        CType(Me.numInstances, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(30, 148)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(88, 23)
        Me.btnStart.TabIndex = 37
        Me.btnStart.Text = "Start Batch"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'numInstances
        '
        Me.numInstances.Location = New System.Drawing.Point(133, 88)
        Me.numInstances.Maximum = New Decimal(New Integer() {256, 0, 0, 0})
        Me.numInstances.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numInstances.Name = "numInstances"
        Me.numInstances.Size = New System.Drawing.Size(59, 20)
        Me.numInstances.TabIndex = 46
        Me.numInstances.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(16, 90)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(82, 13)
        Me.Label6.TabIndex = 45
        Me.Label6.Text = "Instance Count:"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(124, 148)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(82, 23)
        Me.btnCancel.TabIndex = 47
        Me.btnCancel.Text = "Close"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'cbxOverwriteFilesOnBatch
        '
        Me.cbxOverwriteFilesOnBatch.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxOverwriteFilesOnBatch.Location = New System.Drawing.Point(19, 114)
        Me.cbxOverwriteFilesOnBatch.Name = "cbxOverwriteFilesOnBatch"
        Me.cbxOverwriteFilesOnBatch.Size = New System.Drawing.Size(180, 18)
        Me.cbxOverwriteFilesOnBatch.TabIndex = 48
        Me.cbxOverwriteFilesOnBatch.Text = "Overwrite Existing Files On Batch"
        Me.cbxOverwriteFilesOnBatch.UseVisualStyleBackColor = True
        '
        'txtOutput
        '
        Me.txtOutput.Enabled = False
        Me.txtOutput.Location = New System.Drawing.Point(19, 64)
        Me.txtOutput.Name = "txtOutput"
        Me.txtOutput.Size = New System.Drawing.Size(173, 20)
        Me.txtOutput.TabIndex = 49
        '
        'btnOutputFolder
        '
        Me.btnOutputFolder.Location = New System.Drawing.Point(198, 62)
        Me.btnOutputFolder.Name = "btnOutputFolder"
        Me.btnOutputFolder.Size = New System.Drawing.Size(27, 23)
        Me.btnOutputFolder.TabIndex = 50
        Me.btnOutputFolder.Text = "..."
        Me.btnOutputFolder.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 47)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 13)
        Me.Label1.TabIndex = 51
        Me.Label1.Text = "Output Folder:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 7)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(76, 13)
        Me.Label2.TabIndex = 54
        Me.Label2.Text = "Source Folder:"
        '
        'btnSourceFolder
        '
        Me.btnSourceFolder.Location = New System.Drawing.Point(198, 22)
        Me.btnSourceFolder.Name = "btnSourceFolder"
        Me.btnSourceFolder.Size = New System.Drawing.Size(27, 23)
        Me.btnSourceFolder.TabIndex = 53
        Me.btnSourceFolder.Text = "..."
        Me.btnSourceFolder.UseVisualStyleBackColor = True
        '
        'txtSource
        '
        Me.txtSource.Enabled = False
        Me.txtSource.Location = New System.Drawing.Point(19, 24)
        Me.txtSource.Name = "txtSource"
        Me.txtSource.Size = New System.Drawing.Size(173, 20)
        Me.txtSource.TabIndex = 52
        '
        'MultiBatchInstanceStart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(237, 183)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnSourceFolder)
        Me.Controls.Add(Me.txtSource)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnOutputFolder)
        Me.Controls.Add(Me.txtOutput)
        Me.Controls.Add(Me.cbxOverwriteFilesOnBatch)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.numInstances)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.btnStart)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximumSize = New System.Drawing.Size(300, 240)
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "MultiBatchInstanceStart"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Multi-Batch"
        CType(Me.numInstances, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents numInstances As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents cbxOverwriteFilesOnBatch As System.Windows.Forms.CheckBox
    Friend WithEvents txtOutput As System.Windows.Forms.TextBox
    Friend WithEvents btnOutputFolder As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tCheckProcesses As System.Windows.Forms.Timer
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnSourceFolder As System.Windows.Forms.Button
    Friend WithEvents txtSource As System.Windows.Forms.TextBox
End Class
