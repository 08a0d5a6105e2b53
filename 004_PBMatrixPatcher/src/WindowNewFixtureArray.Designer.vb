<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WindowNewFixtureArray
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WindowNewFixtureArray))
        Me.btnClose = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.numSize = New System.Windows.Forms.NumericUpDown()
        Me.numLocX = New System.Windows.Forms.NumericUpDown()
        Me.numLocY = New System.Windows.Forms.NumericUpDown()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rb2D = New System.Windows.Forms.RadioButton()
        Me.num1DX = New System.Windows.Forms.NumericUpDown()
        Me.numCt2Dy = New System.Windows.Forms.NumericUpDown()
        Me.num2Dx = New System.Windows.Forms.NumericUpDown()
        Me.numCt2Dx = New System.Windows.Forms.NumericUpDown()
        Me.num2Dy = New System.Windows.Forms.NumericUpDown()
        Me.lblCT2D = New System.Windows.Forms.Label()
        Me.numCt1D = New System.Windows.Forms.NumericUpDown()
        Me.lblCT1D = New System.Windows.Forms.Label()
        Me.lbl1Dx = New System.Windows.Forms.Label()
        Me.lbl2Dy = New System.Windows.Forms.Label()
        Me.cmb1D = New System.Windows.Forms.ComboBox()
        Me.lbl2Dx = New System.Windows.Forms.Label()
        Me.rb1D = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblVendor = New System.Windows.Forms.Label()
        Me.lblType = New System.Windows.Forms.Label()
        Me.cbxAutoPatch = New System.Windows.Forms.CheckBox()
        Me.txtAdapter = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtFixtureIP = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtUniverse = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtSubnet = New System.Windows.Forms.TextBox()
        Me.grpArtnet = New System.Windows.Forms.GroupBox()
        Me.rbCol = New System.Windows.Forms.RadioButton()
        Me.rbRow = New System.Windows.Forms.RadioButton()
        Me.txtStartAddress = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtUniverseOffset = New System.Windows.Forms.TextBox()
        Me.cbxUNiverseOffsetResetDMXStart = New System.Windows.Forms.CheckBox()
        Me.GroupBox2.SuspendLayout()
        CType(Me.numSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numLocX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numLocY, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.num1DX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCt2Dy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.num2Dx, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCt2Dx, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.num2Dy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCt1D, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpArtnet.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(184, 378)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(65, 23)
        Me.btnClose.TabIndex = 3
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.numSize)
        Me.GroupBox2.Controls.Add(Me.numLocX)
        Me.GroupBox2.Controls.Add(Me.numLocY)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 193)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(341, 67)
        Me.GroupBox2.TabIndex = 349
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Start Location and Size"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(206, 29)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(27, 13)
        Me.Label4.TabIndex = 339
        Me.Label4.Text = "Size"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(303, 29)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(15, 13)
        Me.Label3.TabIndex = 338
        Me.Label3.Text = "%"
        '
        'numSize
        '
        Me.numSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.numSize.DecimalPlaces = 3
        Me.numSize.Location = New System.Drawing.Point(239, 27)
        Me.numSize.Maximum = New Decimal(New Integer() {9999999, 0, 0, 196608})
        Me.numSize.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.numSize.Name = "numSize"
        Me.numSize.Size = New System.Drawing.Size(62, 20)
        Me.numSize.TabIndex = 337
        Me.numSize.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'numLocX
        '
        Me.numLocX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.numLocX.Location = New System.Drawing.Point(26, 27)
        Me.numLocX.Maximum = New Decimal(New Integer() {9999999, 0, 0, 196608})
        Me.numLocX.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147287040})
        Me.numLocX.Name = "numLocX"
        Me.numLocX.Size = New System.Drawing.Size(72, 20)
        Me.numLocX.TabIndex = 331
        '
        'numLocY
        '
        Me.numLocY.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.numLocY.Location = New System.Drawing.Point(123, 27)
        Me.numLocY.Maximum = New Decimal(New Integer() {9999999, 0, 0, 196608})
        Me.numLocY.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147287040})
        Me.numLocY.Name = "numLocY"
        Me.numLocY.Size = New System.Drawing.Size(72, 20)
        Me.numLocY.TabIndex = 332
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(8, 29)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(14, 13)
        Me.Label9.TabIndex = 336
        Me.Label9.Text = "X"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(105, 29)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(14, 13)
        Me.Label10.TabIndex = 335
        Me.Label10.Text = "Y"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rb2D)
        Me.GroupBox1.Controls.Add(Me.num1DX)
        Me.GroupBox1.Controls.Add(Me.numCt2Dy)
        Me.GroupBox1.Controls.Add(Me.num2Dx)
        Me.GroupBox1.Controls.Add(Me.numCt2Dx)
        Me.GroupBox1.Controls.Add(Me.num2Dy)
        Me.GroupBox1.Controls.Add(Me.lblCT2D)
        Me.GroupBox1.Controls.Add(Me.numCt1D)
        Me.GroupBox1.Controls.Add(Me.lblCT1D)
        Me.GroupBox1.Controls.Add(Me.lbl1Dx)
        Me.GroupBox1.Controls.Add(Me.lbl2Dy)
        Me.GroupBox1.Controls.Add(Me.cmb1D)
        Me.GroupBox1.Controls.Add(Me.lbl2Dx)
        Me.GroupBox1.Controls.Add(Me.rb1D)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 266)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(341, 103)
        Me.GroupBox1.TabIndex = 350
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Align Mode"
        '
        'rb2D
        '
        Me.rb2D.AutoSize = True
        Me.rb2D.Checked = True
        Me.rb2D.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rb2D.Location = New System.Drawing.Point(194, 19)
        Me.rb2D.Name = "rb2D"
        Me.rb2D.Size = New System.Drawing.Size(45, 18)
        Me.rb2D.TabIndex = 10
        Me.rb2D.TabStop = True
        Me.rb2D.Text = "2D"
        Me.rb2D.UseVisualStyleBackColor = True
        '
        'num1DX
        '
        Me.num1DX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.num1DX.Location = New System.Drawing.Point(45, 43)
        Me.num1DX.Maximum = New Decimal(New Integer() {9999999, 0, 0, 196608})
        Me.num1DX.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147287040})
        Me.num1DX.Name = "num1DX"
        Me.num1DX.Size = New System.Drawing.Size(72, 20)
        Me.num1DX.TabIndex = 314
        '
        'numCt2Dy
        '
        Me.numCt2Dy.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.numCt2Dy.Location = New System.Drawing.Point(290, 69)
        Me.numCt2Dy.Maximum = New Decimal(New Integer() {99, 0, 0, 0})
        Me.numCt2Dy.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.numCt2Dy.Name = "numCt2Dy"
        Me.numCt2Dy.Size = New System.Drawing.Size(37, 20)
        Me.numCt2Dy.TabIndex = 343
        Me.numCt2Dy.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'num2Dx
        '
        Me.num2Dx.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.num2Dx.Location = New System.Drawing.Point(212, 43)
        Me.num2Dx.Maximum = New Decimal(New Integer() {9999999, 0, 0, 196608})
        Me.num2Dx.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147287040})
        Me.num2Dx.Name = "num2Dx"
        Me.num2Dx.Size = New System.Drawing.Size(72, 20)
        Me.num2Dx.TabIndex = 317
        '
        'numCt2Dx
        '
        Me.numCt2Dx.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.numCt2Dx.Location = New System.Drawing.Point(290, 42)
        Me.numCt2Dx.Maximum = New Decimal(New Integer() {99, 0, 0, 0})
        Me.numCt2Dx.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.numCt2Dx.Name = "numCt2Dx"
        Me.numCt2Dx.Size = New System.Drawing.Size(37, 20)
        Me.numCt2Dx.TabIndex = 342
        Me.numCt2Dx.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'num2Dy
        '
        Me.num2Dy.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.num2Dy.Location = New System.Drawing.Point(212, 69)
        Me.num2Dy.Maximum = New Decimal(New Integer() {9999999, 0, 0, 196608})
        Me.num2Dy.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147287040})
        Me.num2Dy.Name = "num2Dy"
        Me.num2Dy.Size = New System.Drawing.Size(72, 20)
        Me.num2Dy.TabIndex = 318
        '
        'lblCT2D
        '
        Me.lblCT2D.AutoSize = True
        Me.lblCT2D.Location = New System.Drawing.Point(287, 21)
        Me.lblCT2D.Name = "lblCT2D"
        Me.lblCT2D.Size = New System.Drawing.Size(35, 13)
        Me.lblCT2D.TabIndex = 341
        Me.lblCT2D.Text = "Count"
        '
        'numCt1D
        '
        Me.numCt1D.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.numCt1D.Location = New System.Drawing.Point(127, 43)
        Me.numCt1D.Maximum = New Decimal(New Integer() {99, 0, 0, 0})
        Me.numCt1D.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.numCt1D.Name = "numCt1D"
        Me.numCt1D.Size = New System.Drawing.Size(37, 20)
        Me.numCt1D.TabIndex = 340
        Me.numCt1D.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'lblCT1D
        '
        Me.lblCT1D.AutoSize = True
        Me.lblCT1D.Location = New System.Drawing.Point(124, 22)
        Me.lblCT1D.Name = "lblCT1D"
        Me.lblCT1D.Size = New System.Drawing.Size(35, 13)
        Me.lblCT1D.TabIndex = 339
        Me.lblCT1D.Text = "Count"
        '
        'lbl1Dx
        '
        Me.lbl1Dx.AutoSize = True
        Me.lbl1Dx.Location = New System.Drawing.Point(5, 45)
        Me.lbl1Dx.Name = "lbl1Dx"
        Me.lbl1Dx.Size = New System.Drawing.Size(37, 13)
        Me.lbl1Dx.TabIndex = 323
        Me.lbl1Dx.Text = "Gap X"
        '
        'lbl2Dy
        '
        Me.lbl2Dy.AutoSize = True
        Me.lbl2Dy.Location = New System.Drawing.Point(169, 71)
        Me.lbl2Dy.Name = "lbl2Dy"
        Me.lbl2Dy.Size = New System.Drawing.Size(37, 13)
        Me.lbl2Dy.TabIndex = 324
        Me.lbl2Dy.Text = "Gap Y"
        '
        'cmb1D
        '
        Me.cmb1D.FormattingEnabled = True
        Me.cmb1D.Items.AddRange(New Object() {"X", "Y"})
        Me.cmb1D.Location = New System.Drawing.Point(45, 19)
        Me.cmb1D.Name = "cmb1D"
        Me.cmb1D.Size = New System.Drawing.Size(33, 21)
        Me.cmb1D.TabIndex = 326
        Me.cmb1D.Text = "X"
        '
        'lbl2Dx
        '
        Me.lbl2Dx.AutoSize = True
        Me.lbl2Dx.Location = New System.Drawing.Point(169, 45)
        Me.lbl2Dx.Name = "lbl2Dx"
        Me.lbl2Dx.Size = New System.Drawing.Size(37, 13)
        Me.lbl2Dx.TabIndex = 328
        Me.lbl2Dx.Text = "Gap X"
        '
        'rb1D
        '
        Me.rb1D.AutoSize = True
        Me.rb1D.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rb1D.Location = New System.Drawing.Point(6, 19)
        Me.rb1D.Name = "rb1D"
        Me.rb1D.Size = New System.Drawing.Size(45, 18)
        Me.rb1D.TabIndex = 9
        Me.rb1D.Text = "1D"
        Me.rb1D.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(17, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Vendor"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(17, 31)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(31, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Type"
        '
        'lblVendor
        '
        Me.lblVendor.AutoSize = True
        Me.lblVendor.Location = New System.Drawing.Point(64, 9)
        Me.lblVendor.Name = "lblVendor"
        Me.lblVendor.Size = New System.Drawing.Size(41, 13)
        Me.lblVendor.TabIndex = 351
        Me.lblVendor.Text = "Vendor"
        '
        'lblType
        '
        Me.lblType.AutoSize = True
        Me.lblType.Location = New System.Drawing.Point(64, 31)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(31, 13)
        Me.lblType.TabIndex = 352
        Me.lblType.Text = "Type"
        '
        'cbxAutoPatch
        '
        Me.cbxAutoPatch.AutoSize = True
        Me.cbxAutoPatch.Location = New System.Drawing.Point(154, 19)
        Me.cbxAutoPatch.Name = "cbxAutoPatch"
        Me.cbxAutoPatch.Size = New System.Drawing.Size(79, 17)
        Me.cbxAutoPatch.TabIndex = 353
        Me.cbxAutoPatch.Text = "Auto Patch"
        Me.cbxAutoPatch.UseVisualStyleBackColor = True
        '
        'txtAdapter
        '
        Me.txtAdapter.FormattingEnabled = True
        Me.txtAdapter.Items.AddRange(New Object() {"Lan", "Lan2"})
        Me.txtAdapter.Location = New System.Drawing.Point(239, 100)
        Me.txtAdapter.Name = "txtAdapter"
        Me.txtAdapter.Size = New System.Drawing.Size(94, 21)
        Me.txtAdapter.TabIndex = 361
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(158, 103)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(79, 13)
        Me.Label7.TabIndex = 360
        Me.Label7.Text = "Output Adapter"
        '
        'txtFixtureIP
        '
        Me.txtFixtureIP.Location = New System.Drawing.Point(239, 74)
        Me.txtFixtureIP.Name = "txtFixtureIP"
        Me.txtFixtureIP.Size = New System.Drawing.Size(94, 20)
        Me.txtFixtureIP.TabIndex = 359
        Me.txtFixtureIP.Text = "2.255.255.255"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(157, 77)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(76, 13)
        Me.Label5.TabIndex = 358
        Me.Label5.Text = "Target IP Addr"
        '
        'txtUniverse
        '
        Me.txtUniverse.Location = New System.Drawing.Point(97, 74)
        Me.txtUniverse.Name = "txtUniverse"
        Me.txtUniverse.Size = New System.Drawing.Size(44, 20)
        Me.txtUniverse.TabIndex = 355
        Me.txtUniverse.Text = "0"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(15, 77)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(80, 13)
        Me.Label6.TabIndex = 357
        Me.Label6.Text = "Artnet Universe"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(15, 51)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(72, 13)
        Me.Label8.TabIndex = 356
        Me.Label8.Text = "Artnet Subnet"
        '
        'txtSubnet
        '
        Me.txtSubnet.Location = New System.Drawing.Point(97, 48)
        Me.txtSubnet.Name = "txtSubnet"
        Me.txtSubnet.Size = New System.Drawing.Size(44, 20)
        Me.txtSubnet.TabIndex = 354
        Me.txtSubnet.Text = "0"
        '
        'grpArtnet
        '
        Me.grpArtnet.Controls.Add(Me.cbxUNiverseOffsetResetDMXStart)
        Me.grpArtnet.Controls.Add(Me.Label12)
        Me.grpArtnet.Controls.Add(Me.txtUniverseOffset)
        Me.grpArtnet.Controls.Add(Me.rbCol)
        Me.grpArtnet.Controls.Add(Me.rbRow)
        Me.grpArtnet.Controls.Add(Me.txtStartAddress)
        Me.grpArtnet.Controls.Add(Me.Label11)
        Me.grpArtnet.Controls.Add(Me.Label8)
        Me.grpArtnet.Controls.Add(Me.txtAdapter)
        Me.grpArtnet.Controls.Add(Me.txtSubnet)
        Me.grpArtnet.Controls.Add(Me.cbxAutoPatch)
        Me.grpArtnet.Controls.Add(Me.Label7)
        Me.grpArtnet.Controls.Add(Me.Label6)
        Me.grpArtnet.Controls.Add(Me.txtFixtureIP)
        Me.grpArtnet.Controls.Add(Me.txtUniverse)
        Me.grpArtnet.Controls.Add(Me.Label5)
        Me.grpArtnet.Location = New System.Drawing.Point(12, 54)
        Me.grpArtnet.Name = "grpArtnet"
        Me.grpArtnet.Size = New System.Drawing.Size(341, 133)
        Me.grpArtnet.TabIndex = 350
        Me.grpArtnet.TabStop = False
        Me.grpArtnet.Text = "Art-Net Settings"
        '
        'rbCol
        '
        Me.rbCol.AutoSize = True
        Me.rbCol.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbCol.Location = New System.Drawing.Point(284, 18)
        Me.rbCol.Name = "rbCol"
        Me.rbCol.Size = New System.Drawing.Size(46, 18)
        Me.rbCol.TabIndex = 362
        Me.rbCol.Text = "Col"
        Me.rbCol.UseVisualStyleBackColor = True
        '
        'rbRow
        '
        Me.rbRow.AutoSize = True
        Me.rbRow.Checked = True
        Me.rbRow.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbRow.Location = New System.Drawing.Point(239, 18)
        Me.rbRow.Name = "rbRow"
        Me.rbRow.Size = New System.Drawing.Size(53, 18)
        Me.rbRow.TabIndex = 344
        Me.rbRow.TabStop = True
        Me.rbRow.Text = "Row"
        Me.rbRow.UseVisualStyleBackColor = True
        '
        'txtStartAddress
        '
        Me.txtStartAddress.Location = New System.Drawing.Point(97, 22)
        Me.txtStartAddress.Name = "txtStartAddress"
        Me.txtStartAddress.Size = New System.Drawing.Size(44, 20)
        Me.txtStartAddress.TabIndex = 354
        Me.txtStartAddress.Text = "1"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(15, 25)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(56, 13)
        Me.Label11.TabIndex = 355
        Me.Label11.Text = "DMX Start"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(113, 378)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(65, 23)
        Me.btnOK.TabIndex = 353
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(15, 103)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(80, 13)
        Me.Label12.TabIndex = 364
        Me.Label12.Text = "Universe Offset"
        '
        'txtUniverseOffset
        '
        Me.txtUniverseOffset.Location = New System.Drawing.Point(97, 100)
        Me.txtUniverseOffset.Name = "txtUniverseOffset"
        Me.txtUniverseOffset.Size = New System.Drawing.Size(44, 20)
        Me.txtUniverseOffset.TabIndex = 363
        Me.txtUniverseOffset.Text = "0"
        '
        'cbxUNiverseOffsetResetDMXStart
        '
        Me.cbxUNiverseOffsetResetDMXStart.AutoSize = True
        Me.cbxUNiverseOffsetResetDMXStart.Location = New System.Drawing.Point(155, 47)
        Me.cbxUNiverseOffsetResetDMXStart.Name = "cbxUNiverseOffsetResetDMXStart"
        Me.cbxUNiverseOffsetResetDMXStart.Size = New System.Drawing.Size(182, 17)
        Me.cbxUNiverseOffsetResetDMXStart.TabIndex = 365
        Me.cbxUNiverseOffsetResetDMXStart.Text = "Universe Offset Reset DMX Start"
        Me.cbxUNiverseOffsetResetDMXStart.UseVisualStyleBackColor = True
        '
        'WindowNewFixtureArray
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(362, 411)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.grpArtnet)
        Me.Controls.Add(Me.lblType)
        Me.Controls.Add(Me.lblVendor)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "WindowNewFixtureArray"
        Me.Text = "New Fixture Array"
        Me.TopMost = True
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.numSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numLocX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numLocY, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.num1DX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCt2Dy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.num2Dx, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCt2Dx, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.num2Dy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCt1D, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpArtnet.ResumeLayout(False)
        Me.grpArtnet.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents numLocX As System.Windows.Forms.NumericUpDown
    Friend WithEvents numLocY As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rb1D As System.Windows.Forms.RadioButton
    Friend WithEvents rb2D As System.Windows.Forms.RadioButton
    Friend WithEvents num1DX As System.Windows.Forms.NumericUpDown
    Friend WithEvents numCt2Dy As System.Windows.Forms.NumericUpDown
    Friend WithEvents num2Dx As System.Windows.Forms.NumericUpDown
    Friend WithEvents numCt2Dx As System.Windows.Forms.NumericUpDown
    Friend WithEvents num2Dy As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblCT2D As System.Windows.Forms.Label
    Friend WithEvents numCt1D As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblCT1D As System.Windows.Forms.Label
    Friend WithEvents lbl1Dx As System.Windows.Forms.Label
    Friend WithEvents lbl2Dy As System.Windows.Forms.Label
    Friend WithEvents cmb1D As System.Windows.Forms.ComboBox
    Friend WithEvents lbl2Dx As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblVendor As System.Windows.Forms.Label
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents cbxAutoPatch As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents numSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtAdapter As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtFixtureIP As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtUniverse As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtSubnet As System.Windows.Forms.TextBox
    Friend WithEvents grpArtnet As System.Windows.Forms.GroupBox
    Friend WithEvents txtStartAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents rbCol As System.Windows.Forms.RadioButton
    Friend WithEvents rbRow As System.Windows.Forms.RadioButton
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtUniverseOffset As System.Windows.Forms.TextBox
    Friend WithEvents cbxUNiverseOffsetResetDMXStart As System.Windows.Forms.CheckBox
End Class
