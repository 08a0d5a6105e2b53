<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LensDistortionOverlay
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnUndistorted = New System.Windows.Forms.Button()
        Me.btnLensCorrection = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblPrecision = New System.Windows.Forms.Label()
        Me.btnSaveLensMesh = New System.Windows.Forms.Button()
        Me.NumX = New System.Windows.Forms.NumericUpDown()
        Me.numY = New System.Windows.Forms.NumericUpDown()
        CType(Me.NumX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numY, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnClose.Location = New System.Drawing.Point(720, 12)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(26, 23)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "X"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnUndistorted
        '
        Me.btnUndistorted.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnUndistorted.Location = New System.Drawing.Point(174, 12)
        Me.btnUndistorted.Name = "btnUndistorted"
        Me.btnUndistorted.Size = New System.Drawing.Size(108, 23)
        Me.btnUndistorted.TabIndex = 1
        Me.btnUndistorted.Text = "Show Undistorted"
        Me.btnUndistorted.UseVisualStyleBackColor = True
        '
        'btnLensCorrection
        '
        Me.btnLensCorrection.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnLensCorrection.Location = New System.Drawing.Point(288, 12)
        Me.btnLensCorrection.Name = "btnLensCorrection"
        Me.btnLensCorrection.Size = New System.Drawing.Size(121, 23)
        Me.btnLensCorrection.TabIndex = 2
        Me.btnLensCorrection.Text = "Show Lens Correction"
        Me.btnLensCorrection.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Black
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(415, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Precision:"
        '
        'lblPrecision
        '
        Me.lblPrecision.AutoSize = True
        Me.lblPrecision.BackColor = System.Drawing.Color.Black
        Me.lblPrecision.ForeColor = System.Drawing.Color.White
        Me.lblPrecision.Location = New System.Drawing.Point(474, 17)
        Me.lblPrecision.Name = "lblPrecision"
        Me.lblPrecision.Size = New System.Drawing.Size(59, 13)
        Me.lblPrecision.TabIndex = 4
        Me.lblPrecision.Text = "0.00 (Pixel)"
        '
        'btnSaveLensMesh
        '
        Me.btnSaveLensMesh.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSaveLensMesh.Location = New System.Drawing.Point(12, 12)
        Me.btnSaveLensMesh.Name = "btnSaveLensMesh"
        Me.btnSaveLensMesh.Size = New System.Drawing.Size(156, 23)
        Me.btnSaveLensMesh.TabIndex = 5
        Me.btnSaveLensMesh.Text = "Save Lens Correction Mesh ..."
        Me.btnSaveLensMesh.UseVisualStyleBackColor = True
        '
        'NumX
        '
        Me.NumX.Location = New System.Drawing.Point(12, 41)
        Me.NumX.Maximum = New Decimal(New Integer() {1024, 0, 0, 0})
        Me.NumX.Minimum = New Decimal(New Integer() {1024, 0, 0, -2147483648})
        Me.NumX.Name = "NumX"
        Me.NumX.Size = New System.Drawing.Size(70, 20)
        Me.NumX.TabIndex = 6
        Me.NumX.Visible = False
        '
        'numY
        '
        Me.numY.Location = New System.Drawing.Point(12, 67)
        Me.numY.Maximum = New Decimal(New Integer() {1024, 0, 0, 0})
        Me.numY.Minimum = New Decimal(New Integer() {1024, 0, 0, -2147483648})
        Me.numY.Name = "numY"
        Me.numY.Size = New System.Drawing.Size(70, 20)
        Me.numY.TabIndex = 7
        Me.numY.Visible = False
        '
        'LensDistortionOverlay
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(758, 439)
        Me.Controls.Add(Me.numY)
        Me.Controls.Add(Me.NumX)
        Me.Controls.Add(Me.btnSaveLensMesh)
        Me.Controls.Add(Me.lblPrecision)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnLensCorrection)
        Me.Controls.Add(Me.btnUndistorted)
        Me.Controls.Add(Me.btnClose)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "LensDistortionOverlay"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Test_Dialog"
        CType(Me.NumX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numY, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnUndistorted As System.Windows.Forms.Button
    Friend WithEvents btnLensCorrection As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblPrecision As System.Windows.Forms.Label
    Friend WithEvents btnSaveLensMesh As System.Windows.Forms.Button
    Friend WithEvents NumX As System.Windows.Forms.NumericUpDown
    Friend WithEvents numY As System.Windows.Forms.NumericUpDown
End Class
