<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class YawPitchDistance_Location_Calculator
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(YawPitchDistance_Location_Calculator))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.numD1 = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.numP1 = New System.Windows.Forms.NumericUpDown()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.numY1 = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.numY2 = New System.Windows.Forms.NumericUpDown()
        Me.numP2 = New System.Windows.Forms.NumericUpDown()
        Me.numD2 = New System.Windows.Forms.NumericUpDown()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.numHeight = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.numY3 = New System.Windows.Forms.NumericUpDown()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.numP3 = New System.Windows.Forms.NumericUpDown()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.numD3 = New System.Windows.Forms.NumericUpDown()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.numY4 = New System.Windows.Forms.NumericUpDown()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.numP4 = New System.Windows.Forms.NumericUpDown()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.numD4 = New System.Windows.Forms.NumericUpDown()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.lblFov = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.btnFovCalc = New System.Windows.Forms.Button()
        Me.lx1 = New System.Windows.Forms.NumericUpDown()
        Me.lY1 = New System.Windows.Forms.NumericUpDown()
        Me.lZ1 = New System.Windows.Forms.NumericUpDown()
        Me.lz2 = New System.Windows.Forms.NumericUpDown()
        Me.ly2 = New System.Windows.Forms.NumericUpDown()
        Me.lx2 = New System.Windows.Forms.NumericUpDown()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.lz3 = New System.Windows.Forms.NumericUpDown()
        Me.ly3 = New System.Windows.Forms.NumericUpDown()
        Me.lx3 = New System.Windows.Forms.NumericUpDown()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.lz4 = New System.Windows.Forms.NumericUpDown()
        Me.ly4 = New System.Windows.Forms.NumericUpDown()
        Me.lx4 = New System.Windows.Forms.NumericUpDown()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        CType(Me.numD1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numP1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numY1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numY2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numP2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numD2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numY3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numP3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numD3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numY4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numP4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numD4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lx1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lY1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lZ1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lz2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ly2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lx2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lz3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ly3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lx3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lz4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ly4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lx4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(365, 304)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(150, 23)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Apply to Selected Camera"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 100)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(52, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Distance:"
        '
        'numD1
        '
        Me.numD1.DecimalPlaces = 3
        Me.numD1.Location = New System.Drawing.Point(67, 98)
        Me.numD1.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numD1.Name = "numD1"
        Me.numD1.Size = New System.Drawing.Size(77, 20)
        Me.numD1.TabIndex = 3
        Me.numD1.Value = New Decimal(New Integer() {25, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(27, 123)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(34, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Pitch:"
        '
        'numP1
        '
        Me.numP1.DecimalPlaces = 3
        Me.numP1.Location = New System.Drawing.Point(67, 121)
        Me.numP1.Maximum = New Decimal(New Integer() {179, 0, 0, 0})
        Me.numP1.Minimum = New Decimal(New Integer() {179, 0, 0, -2147483648})
        Me.numP1.Name = "numP1"
        Me.numP1.Size = New System.Drawing.Size(77, 20)
        Me.numP1.TabIndex = 5
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(365, 391)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(150, 23)
        Me.Button2.TabIndex = 8
        Me.Button2.Text = "Close"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'numY1
        '
        Me.numY1.DecimalPlaces = 3
        Me.numY1.Location = New System.Drawing.Point(67, 144)
        Me.numY1.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.numY1.Name = "numY1"
        Me.numY1.Size = New System.Drawing.Size(77, 20)
        Me.numY1.TabIndex = 10
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(30, 146)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(31, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Yaw:"
        '
        'numY2
        '
        Me.numY2.DecimalPlaces = 3
        Me.numY2.Location = New System.Drawing.Point(222, 144)
        Me.numY2.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.numY2.Name = "numY2"
        Me.numY2.Size = New System.Drawing.Size(77, 20)
        Me.numY2.TabIndex = 16
        '
        'numP2
        '
        Me.numP2.DecimalPlaces = 3
        Me.numP2.Location = New System.Drawing.Point(222, 121)
        Me.numP2.Maximum = New Decimal(New Integer() {179, 0, 0, 0})
        Me.numP2.Minimum = New Decimal(New Integer() {179, 0, 0, -2147483648})
        Me.numP2.Name = "numP2"
        Me.numP2.Size = New System.Drawing.Size(77, 20)
        Me.numP2.TabIndex = 14
        '
        'numD2
        '
        Me.numD2.DecimalPlaces = 3
        Me.numD2.Location = New System.Drawing.Point(222, 98)
        Me.numD2.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numD2.Name = "numD2"
        Me.numD2.Size = New System.Drawing.Size(77, 20)
        Me.numD2.TabIndex = 12
        Me.numD2.Value = New Decimal(New Integer() {25, 0, 0, 0})
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(41, 174)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(17, 13)
        Me.Label7.TabIndex = 17
        Me.Label7.Text = "X:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(41, 197)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(17, 13)
        Me.Label6.TabIndex = 19
        Me.Label6.Text = "Y:"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(41, 220)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(17, 13)
        Me.Label9.TabIndex = 21
        Me.Label9.Text = "Z:"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(185, 146)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(31, 13)
        Me.Label16.TabIndex = 31
        Me.Label16.Text = "Yaw:"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(182, 123)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(34, 13)
        Me.Label17.TabIndex = 30
        Me.Label17.Text = "Pitch:"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(164, 100)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(52, 13)
        Me.Label18.TabIndex = 29
        Me.Label18.Text = "Distance:"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(64, 80)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(75, 13)
        Me.Label19.TabIndex = 32
        Me.Label19.Text = "Projector Lens"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(219, 80)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(83, 13)
        Me.Label20.TabIndex = 33
        Me.Label20.Text = "Projector Target"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImage = My.Resources.Resources.ProjectorLocation
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.ErrorImage = CType(resources.GetObject("PictureBox1.ErrorImage"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(341, 57)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(200, 160)
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(26, 13)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(278, 26)
        Me.Label21.TabIndex = 34
        Me.Label21.Text = "Calculate the Projectors 3D XYZ Position by measuring its" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Lens and Target Location" & _
            " with a Pan && Tilt Distometer"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(25, 57)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(188, 13)
        Me.Label22.TabIndex = 35
        Me.Label22.Text = "Distometer Height (from Ground 0,0,0):"
        '
        'numHeight
        '
        Me.numHeight.DecimalPlaces = 3
        Me.numHeight.Location = New System.Drawing.Point(222, 55)
        Me.numHeight.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numHeight.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.numHeight.Name = "numHeight"
        Me.numHeight.Size = New System.Drawing.Size(77, 20)
        Me.numHeight.TabIndex = 36
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 258)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(127, 13)
        Me.Label4.TabIndex = 49
        Me.Label4.Text = "Projector Center Line Left"
        '
        'numY3
        '
        Me.numY3.DecimalPlaces = 3
        Me.numY3.Location = New System.Drawing.Point(67, 320)
        Me.numY3.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.numY3.Name = "numY3"
        Me.numY3.Size = New System.Drawing.Size(77, 20)
        Me.numY3.TabIndex = 42
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(30, 322)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(31, 13)
        Me.Label24.TabIndex = 41
        Me.Label24.Text = "Yaw:"
        '
        'numP3
        '
        Me.numP3.DecimalPlaces = 3
        Me.numP3.Location = New System.Drawing.Point(67, 297)
        Me.numP3.Maximum = New Decimal(New Integer() {179, 0, 0, 0})
        Me.numP3.Minimum = New Decimal(New Integer() {179, 0, 0, -2147483648})
        Me.numP3.Name = "numP3"
        Me.numP3.Size = New System.Drawing.Size(77, 20)
        Me.numP3.TabIndex = 40
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(27, 299)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(34, 13)
        Me.Label25.TabIndex = 39
        Me.Label25.Text = "Pitch:"
        '
        'numD3
        '
        Me.numD3.DecimalPlaces = 3
        Me.numD3.Location = New System.Drawing.Point(67, 274)
        Me.numD3.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numD3.Name = "numD3"
        Me.numD3.Size = New System.Drawing.Size(77, 20)
        Me.numD3.TabIndex = 38
        Me.numD3.Value = New Decimal(New Integer() {25, 0, 0, 0})
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(9, 276)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(52, 13)
        Me.Label26.TabIndex = 37
        Me.Label26.Text = "Distance:"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(166, 258)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(134, 13)
        Me.Label27.TabIndex = 62
        Me.Label27.Text = "Projector Center Line Right"
        '
        'numY4
        '
        Me.numY4.DecimalPlaces = 3
        Me.numY4.Location = New System.Drawing.Point(222, 320)
        Me.numY4.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.numY4.Name = "numY4"
        Me.numY4.Size = New System.Drawing.Size(77, 20)
        Me.numY4.TabIndex = 55
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(185, 322)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(31, 13)
        Me.Label34.TabIndex = 54
        Me.Label34.Text = "Yaw:"
        '
        'numP4
        '
        Me.numP4.DecimalPlaces = 3
        Me.numP4.Location = New System.Drawing.Point(222, 297)
        Me.numP4.Maximum = New Decimal(New Integer() {179, 0, 0, 0})
        Me.numP4.Minimum = New Decimal(New Integer() {179, 0, 0, -2147483648})
        Me.numP4.Name = "numP4"
        Me.numP4.Size = New System.Drawing.Size(77, 20)
        Me.numP4.TabIndex = 53
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(182, 299)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(34, 13)
        Me.Label35.TabIndex = 52
        Me.Label35.Text = "Pitch:"
        '
        'numD4
        '
        Me.numD4.DecimalPlaces = 3
        Me.numD4.Location = New System.Drawing.Point(222, 274)
        Me.numD4.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numD4.Name = "numD4"
        Me.numD4.Size = New System.Drawing.Size(77, 20)
        Me.numD4.TabIndex = 51
        Me.numD4.Value = New Decimal(New Integer() {25, 0, 0, 0})
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(164, 276)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(52, 13)
        Me.Label36.TabIndex = 50
        Me.Label36.Text = "Distance:"
        '
        'lblFov
        '
        Me.lblFov.AutoSize = True
        Me.lblFov.Location = New System.Drawing.Point(446, 244)
        Me.lblFov.Name = "lblFov"
        Me.lblFov.Size = New System.Drawing.Size(33, 13)
        Me.lblFov.TabIndex = 64
        Me.lblFov.Text = "value"
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(409, 244)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(31, 13)
        Me.Label38.TabIndex = 63
        Me.Label38.Text = "FOV:"
        '
        'btnFovCalc
        '
        Me.btnFovCalc.Location = New System.Drawing.Point(365, 275)
        Me.btnFovCalc.Name = "btnFovCalc"
        Me.btnFovCalc.Size = New System.Drawing.Size(150, 23)
        Me.btnFovCalc.TabIndex = 65
        Me.btnFovCalc.Text = "Calculate FOV"
        Me.btnFovCalc.UseVisualStyleBackColor = True
        '
        'lx1
        '
        Me.lx1.DecimalPlaces = 3
        Me.lx1.Location = New System.Drawing.Point(67, 172)
        Me.lx1.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.lx1.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.lx1.Name = "lx1"
        Me.lx1.Size = New System.Drawing.Size(78, 20)
        Me.lx1.TabIndex = 66
        '
        'lY1
        '
        Me.lY1.DecimalPlaces = 3
        Me.lY1.Location = New System.Drawing.Point(67, 195)
        Me.lY1.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.lY1.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.lY1.Name = "lY1"
        Me.lY1.Size = New System.Drawing.Size(78, 20)
        Me.lY1.TabIndex = 67
        '
        'lZ1
        '
        Me.lZ1.DecimalPlaces = 3
        Me.lZ1.Location = New System.Drawing.Point(67, 218)
        Me.lZ1.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.lZ1.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.lZ1.Name = "lZ1"
        Me.lZ1.Size = New System.Drawing.Size(78, 20)
        Me.lZ1.TabIndex = 68
        '
        'lz2
        '
        Me.lz2.DecimalPlaces = 3
        Me.lz2.Location = New System.Drawing.Point(221, 218)
        Me.lz2.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.lz2.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.lz2.Name = "lz2"
        Me.lz2.Size = New System.Drawing.Size(78, 20)
        Me.lz2.TabIndex = 74
        '
        'ly2
        '
        Me.ly2.DecimalPlaces = 3
        Me.ly2.Location = New System.Drawing.Point(221, 195)
        Me.ly2.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.ly2.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.ly2.Name = "ly2"
        Me.ly2.Size = New System.Drawing.Size(78, 20)
        Me.ly2.TabIndex = 73
        '
        'lx2
        '
        Me.lx2.DecimalPlaces = 3
        Me.lx2.Location = New System.Drawing.Point(221, 172)
        Me.lx2.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.lx2.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.lx2.Name = "lx2"
        Me.lx2.Size = New System.Drawing.Size(78, 20)
        Me.lx2.TabIndex = 72
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(195, 220)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(17, 13)
        Me.Label5.TabIndex = 71
        Me.Label5.Text = "Z:"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(195, 197)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(17, 13)
        Me.Label10.TabIndex = 70
        Me.Label10.Text = "Y:"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(195, 174)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(17, 13)
        Me.Label14.TabIndex = 69
        Me.Label14.Text = "X:"
        '
        'lz3
        '
        Me.lz3.DecimalPlaces = 3
        Me.lz3.Location = New System.Drawing.Point(67, 394)
        Me.lz3.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.lz3.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.lz3.Name = "lz3"
        Me.lz3.Size = New System.Drawing.Size(78, 20)
        Me.lz3.TabIndex = 80
        '
        'ly3
        '
        Me.ly3.DecimalPlaces = 3
        Me.ly3.Location = New System.Drawing.Point(67, 371)
        Me.ly3.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.ly3.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.ly3.Name = "ly3"
        Me.ly3.Size = New System.Drawing.Size(78, 20)
        Me.ly3.TabIndex = 79
        '
        'lx3
        '
        Me.lx3.DecimalPlaces = 3
        Me.lx3.Location = New System.Drawing.Point(67, 348)
        Me.lx3.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.lx3.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.lx3.Name = "lx3"
        Me.lx3.Size = New System.Drawing.Size(78, 20)
        Me.lx3.TabIndex = 78
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(41, 396)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(17, 13)
        Me.Label11.TabIndex = 77
        Me.Label11.Text = "Z:"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(41, 373)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(17, 13)
        Me.Label13.TabIndex = 76
        Me.Label13.Text = "Y:"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(41, 350)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(17, 13)
        Me.Label15.TabIndex = 75
        Me.Label15.Text = "X:"
        '
        'lz4
        '
        Me.lz4.DecimalPlaces = 3
        Me.lz4.Location = New System.Drawing.Point(222, 394)
        Me.lz4.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.lz4.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.lz4.Name = "lz4"
        Me.lz4.Size = New System.Drawing.Size(78, 20)
        Me.lz4.TabIndex = 86
        '
        'ly4
        '
        Me.ly4.DecimalPlaces = 3
        Me.ly4.Location = New System.Drawing.Point(222, 371)
        Me.ly4.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.ly4.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.ly4.Name = "ly4"
        Me.ly4.Size = New System.Drawing.Size(78, 20)
        Me.ly4.TabIndex = 85
        '
        'lx4
        '
        Me.lx4.DecimalPlaces = 3
        Me.lx4.Location = New System.Drawing.Point(222, 348)
        Me.lx4.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.lx4.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.lx4.Name = "lx4"
        Me.lx4.Size = New System.Drawing.Size(78, 20)
        Me.lx4.TabIndex = 84
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(196, 396)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(17, 13)
        Me.Label8.TabIndex = 83
        Me.Label8.Text = "Z:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(196, 373)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(17, 13)
        Me.Label12.TabIndex = 82
        Me.Label12.Text = "Y:"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(196, 350)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(17, 13)
        Me.Label23.TabIndex = 81
        Me.Label23.Text = "X:"
        '
        'YawPitchDistance_Location_Calculator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(553, 423)
        Me.Controls.Add(Me.lz4)
        Me.Controls.Add(Me.ly4)
        Me.Controls.Add(Me.lx4)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label23)
        Me.Controls.Add(Me.lz3)
        Me.Controls.Add(Me.ly3)
        Me.Controls.Add(Me.lx3)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.lz2)
        Me.Controls.Add(Me.ly2)
        Me.Controls.Add(Me.lx2)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.lZ1)
        Me.Controls.Add(Me.lY1)
        Me.Controls.Add(Me.lx1)
        Me.Controls.Add(Me.btnFovCalc)
        Me.Controls.Add(Me.lblFov)
        Me.Controls.Add(Me.Label38)
        Me.Controls.Add(Me.Label27)
        Me.Controls.Add(Me.numY4)
        Me.Controls.Add(Me.Label34)
        Me.Controls.Add(Me.numP4)
        Me.Controls.Add(Me.Label35)
        Me.Controls.Add(Me.numD4)
        Me.Controls.Add(Me.Label36)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.numY3)
        Me.Controls.Add(Me.Label24)
        Me.Controls.Add(Me.numP3)
        Me.Controls.Add(Me.Label25)
        Me.Controls.Add(Me.numD3)
        Me.Controls.Add(Me.Label26)
        Me.Controls.Add(Me.numHeight)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.Label21)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.numY2)
        Me.Controls.Add(Me.numP2)
        Me.Controls.Add(Me.numD2)
        Me.Controls.Add(Me.numY1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.numP1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.numD1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "YawPitchDistance_Location_Calculator"
        Me.Text = "3D Projector Location"
        Me.TopMost = True
        CType(Me.numD1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numP1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numY1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numY2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numP2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numD2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numY3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numP3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numD3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numY4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numP4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numD4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lx1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lY1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lZ1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lz2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ly2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lx2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lz3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ly3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lx3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lz4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ly4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lx4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents numD1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents numP1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents numY1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents numY2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents numP2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents numD2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents numHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents numY3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents numP3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents numD3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents numY4 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents numP4 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents numD4 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents lblFov As System.Windows.Forms.Label
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents btnFovCalc As System.Windows.Forms.Button
    Friend WithEvents lx1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lY1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lZ1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lz2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents ly2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lx2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents lz3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents ly3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lx3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lz4 As System.Windows.Forms.NumericUpDown
    Friend WithEvents ly4 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lx4 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label

End Class
