<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.btnCoarse = New System.Windows.Forms.Button()
        Me.btnFine = New System.Windows.Forms.Button()
        Me.bup = New System.Windows.Forms.Button()
        Me.bdown = New System.Windows.Forms.Button()
        Me.bright = New System.Windows.Forms.Button()
        Me.bleft = New System.Windows.Forms.Button()
        Me.btnGoto4 = New System.Windows.Forms.Button()
        Me.btnGoto3 = New System.Windows.Forms.Button()
        Me.btnGoto2 = New System.Windows.Forms.Button()
        Me.btnGoto1 = New System.Windows.Forms.Button()
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.numDevice = New System.Windows.Forms.NumericUpDown()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.numSite = New System.Windows.Forms.NumericUpDown()
        Me.lblRoll = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.lblFov = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.btnCalculateRoll = New System.Windows.Forms.Button()
        Me.btnCalcFov = New System.Windows.Forms.Button()
        Me.btnSetRight = New System.Windows.Forms.Button()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.txtRz = New System.Windows.Forms.TextBox()
        Me.txtRy = New System.Windows.Forms.TextBox()
        Me.txtRx = New System.Windows.Forms.TextBox()
        Me.btnSetLeft = New System.Windows.Forms.Button()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.txtLz = New System.Windows.Forms.TextBox()
        Me.txtLy = New System.Windows.Forms.TextBox()
        Me.txtLx = New System.Windows.Forms.TextBox()
        Me.btnSetTarget = New System.Windows.Forms.Button()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.txtTz = New System.Windows.Forms.TextBox()
        Me.txtTy = New System.Windows.Forms.TextBox()
        Me.txtTx = New System.Windows.Forms.TextBox()
        Me.btnSetViewPoint = New System.Windows.Forms.Button()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtVz = New System.Windows.Forms.TextBox()
        Me.txtVy = New System.Windows.Forms.TextBox()
        Me.txtVx = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblTilt = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.lblPan = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.lblAlpha = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txZ = New System.Windows.Forms.TextBox()
        Me.txY = New System.Windows.Forms.TextBox()
        Me.txX = New System.Windows.Forms.TextBox()
        Me.btnToClipBoard = New System.Windows.Forms.Button()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.toZ = New System.Windows.Forms.TextBox()
        Me.toY = New System.Windows.Forms.TextBox()
        Me.toX = New System.Windows.Forms.TextBox()
        Me.cbxUseOrigin = New System.Windows.Forms.CheckBox()
        Me.btnSetXAxis = New System.Windows.Forms.Button()
        Me.btnSetOrigin = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnAddLine = New System.Windows.Forms.Button()
        Me.tz = New System.Windows.Forms.TextBox()
        Me.ty = New System.Windows.Forms.TextBox()
        Me.tx = New System.Windows.Forms.TextBox()
        Me.rtxtNotes = New System.Windows.Forms.RichTextBox()
        Me.btnCompOff = New System.Windows.Forms.Button()
        Me.btnCompOnFINE = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnCompOnSTD = New System.Windows.Forms.Button()
        Me.btnXYZ = New System.Windows.Forms.Button()
        Me.btnLaserOff = New System.Windows.Forms.Button()
        Me.btnLaserOn = New System.Windows.Forms.Button()
        Me.btnGSIoff = New System.Windows.Forms.Button()
        Me.btnGSIon = New System.Windows.Forms.Button()
        Me.cmbPorts = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.WwwcooluxcomToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.RevToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnGotoLine = New System.Windows.Forms.Button()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.txtIP = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.lblLens = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        CType(Me.numDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numSite, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCoarse
        '
        Me.btnCoarse.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCoarse.Location = New System.Drawing.Point(535, 107)
        Me.btnCoarse.Name = "btnCoarse"
        Me.btnCoarse.Size = New System.Drawing.Size(42, 23)
        Me.btnCoarse.TabIndex = 387
        Me.btnCoarse.Text = "Coarse"
        Me.btnCoarse.UseVisualStyleBackColor = True
        '
        'btnFine
        '
        Me.btnFine.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnFine.Location = New System.Drawing.Point(363, 107)
        Me.btnFine.Name = "btnFine"
        Me.btnFine.Size = New System.Drawing.Size(40, 23)
        Me.btnFine.TabIndex = 386
        Me.btnFine.Text = "Fine"
        Me.btnFine.UseVisualStyleBackColor = True
        '
        'bup
        '
        Me.bup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bup.Location = New System.Drawing.Point(363, 136)
        Me.bup.Name = "bup"
        Me.bup.Size = New System.Drawing.Size(40, 23)
        Me.bup.TabIndex = 385
        Me.bup.Text = "Up"
        Me.bup.UseVisualStyleBackColor = True
        '
        'bdown
        '
        Me.bdown.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bdown.Location = New System.Drawing.Point(363, 165)
        Me.bdown.Name = "bdown"
        Me.bdown.Size = New System.Drawing.Size(40, 23)
        Me.bdown.TabIndex = 384
        Me.bdown.Text = "Down"
        Me.bdown.UseVisualStyleBackColor = True
        '
        'bright
        '
        Me.bright.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bright.Location = New System.Drawing.Point(535, 165)
        Me.bright.Name = "bright"
        Me.bright.Size = New System.Drawing.Size(42, 23)
        Me.bright.TabIndex = 383
        Me.bright.Text = "Right"
        Me.bright.UseVisualStyleBackColor = True
        '
        'bleft
        '
        Me.bleft.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bleft.Location = New System.Drawing.Point(535, 136)
        Me.bleft.Name = "bleft"
        Me.bleft.Size = New System.Drawing.Size(42, 23)
        Me.bleft.TabIndex = 382
        Me.bleft.Text = "Left"
        Me.bleft.UseVisualStyleBackColor = True
        '
        'btnGoto4
        '
        Me.btnGoto4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnGoto4.Location = New System.Drawing.Point(273, 37)
        Me.btnGoto4.Name = "btnGoto4"
        Me.btnGoto4.Size = New System.Drawing.Size(47, 23)
        Me.btnGoto4.TabIndex = 381
        Me.btnGoto4.Text = "Goto"
        Me.btnGoto4.UseVisualStyleBackColor = True
        '
        'btnGoto3
        '
        Me.btnGoto3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnGoto3.Location = New System.Drawing.Point(273, 37)
        Me.btnGoto3.Name = "btnGoto3"
        Me.btnGoto3.Size = New System.Drawing.Size(47, 23)
        Me.btnGoto3.TabIndex = 380
        Me.btnGoto3.Text = "Goto"
        Me.btnGoto3.UseVisualStyleBackColor = True
        '
        'btnGoto2
        '
        Me.btnGoto2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnGoto2.Location = New System.Drawing.Point(273, 38)
        Me.btnGoto2.Name = "btnGoto2"
        Me.btnGoto2.Size = New System.Drawing.Size(47, 23)
        Me.btnGoto2.TabIndex = 379
        Me.btnGoto2.Text = "Goto"
        Me.btnGoto2.UseVisualStyleBackColor = True
        '
        'btnGoto1
        '
        Me.btnGoto1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnGoto1.Location = New System.Drawing.Point(273, 37)
        Me.btnGoto1.Name = "btnGoto1"
        Me.btnGoto1.Size = New System.Drawing.Size(47, 23)
        Me.btnGoto1.TabIndex = 378
        Me.btnGoto1.Text = "Goto"
        Me.btnGoto1.UseVisualStyleBackColor = True
        '
        'btnUpdate
        '
        Me.btnUpdate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnUpdate.Location = New System.Drawing.Point(223, 81)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(98, 23)
        Me.btnUpdate.TabIndex = 377
        Me.btnUpdate.Text = "Update PB"
        Me.btnUpdate.UseVisualStyleBackColor = True
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(80, 57)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(41, 13)
        Me.Label30.TabIndex = 376
        Me.Label30.Text = "Device"
        '
        'numDevice
        '
        Me.numDevice.Location = New System.Drawing.Point(123, 55)
        Me.numDevice.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.numDevice.Name = "numDevice"
        Me.numDevice.Size = New System.Drawing.Size(40, 20)
        Me.numDevice.TabIndex = 375
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(10, 57)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(25, 13)
        Me.Label10.TabIndex = 374
        Me.Label10.Text = "Site"
        '
        'numSite
        '
        Me.numSite.Location = New System.Drawing.Point(37, 55)
        Me.numSite.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.numSite.Name = "numSite"
        Me.numSite.Size = New System.Drawing.Size(40, 20)
        Me.numSite.TabIndex = 373
        '
        'lblRoll
        '
        Me.lblRoll.AutoSize = True
        Me.lblRoll.Location = New System.Drawing.Point(172, 29)
        Me.lblRoll.Name = "lblRoll"
        Me.lblRoll.Size = New System.Drawing.Size(33, 13)
        Me.lblRoll.TabIndex = 372
        Me.lblRoll.Text = "value"
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(146, 29)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(28, 13)
        Me.Label31.TabIndex = 371
        Me.Label31.Text = "Roll:"
        '
        'lblFov
        '
        Me.lblFov.AutoSize = True
        Me.lblFov.Location = New System.Drawing.Point(35, 29)
        Me.lblFov.Name = "lblFov"
        Me.lblFov.Size = New System.Drawing.Size(33, 13)
        Me.lblFov.TabIndex = 370
        Me.lblFov.Text = "value"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(9, 29)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(28, 13)
        Me.Label29.TabIndex = 369
        Me.Label29.Text = "Fov:"
        '
        'btnCalculateRoll
        '
        Me.btnCalculateRoll.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCalculateRoll.Location = New System.Drawing.Point(223, 25)
        Me.btnCalculateRoll.Name = "btnCalculateRoll"
        Me.btnCalculateRoll.Size = New System.Drawing.Size(98, 23)
        Me.btnCalculateRoll.TabIndex = 368
        Me.btnCalculateRoll.Text = "Calculate Roll"
        Me.btnCalculateRoll.UseVisualStyleBackColor = True
        '
        'btnCalcFov
        '
        Me.btnCalcFov.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCalcFov.Location = New System.Drawing.Point(223, 52)
        Me.btnCalcFov.Name = "btnCalcFov"
        Me.btnCalcFov.Size = New System.Drawing.Size(98, 23)
        Me.btnCalcFov.TabIndex = 367
        Me.btnCalcFov.Text = "Calculate FOV"
        Me.btnCalcFov.UseVisualStyleBackColor = True
        '
        'btnSetRight
        '
        Me.btnSetRight.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSetRight.Location = New System.Drawing.Point(11, 37)
        Me.btnSetRight.Name = "btnSetRight"
        Me.btnSetRight.Size = New System.Drawing.Size(40, 23)
        Me.btnSetRight.TabIndex = 366
        Me.btnSetRight.Text = "Set"
        Me.btnSetRight.UseVisualStyleBackColor = True
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(227, 22)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(14, 13)
        Me.Label23.TabIndex = 365
        Me.Label23.Text = "Z"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(155, 22)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(14, 13)
        Me.Label24.TabIndex = 364
        Me.Label24.Text = "Y"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(80, 22)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(14, 13)
        Me.Label25.TabIndex = 363
        Me.Label25.Text = "X"
        '
        'txtRz
        '
        Me.txtRz.Location = New System.Drawing.Point(201, 39)
        Me.txtRz.Name = "txtRz"
        Me.txtRz.Size = New System.Drawing.Size(66, 20)
        Me.txtRz.TabIndex = 362
        '
        'txtRy
        '
        Me.txtRy.Location = New System.Drawing.Point(129, 39)
        Me.txtRy.Name = "txtRy"
        Me.txtRy.Size = New System.Drawing.Size(66, 20)
        Me.txtRy.TabIndex = 361
        '
        'txtRx
        '
        Me.txtRx.Location = New System.Drawing.Point(57, 38)
        Me.txtRx.Name = "txtRx"
        Me.txtRx.Size = New System.Drawing.Size(66, 20)
        Me.txtRx.TabIndex = 360
        '
        'btnSetLeft
        '
        Me.btnSetLeft.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSetLeft.Location = New System.Drawing.Point(11, 37)
        Me.btnSetLeft.Name = "btnSetLeft"
        Me.btnSetLeft.Size = New System.Drawing.Size(40, 23)
        Me.btnSetLeft.TabIndex = 359
        Me.btnSetLeft.Text = "Set"
        Me.btnSetLeft.UseVisualStyleBackColor = True
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(227, 23)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(14, 13)
        Me.Label26.TabIndex = 358
        Me.Label26.Text = "Z"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(155, 23)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(14, 13)
        Me.Label27.TabIndex = 357
        Me.Label27.Text = "Y"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(80, 23)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(14, 13)
        Me.Label28.TabIndex = 356
        Me.Label28.Text = "X"
        '
        'txtLz
        '
        Me.txtLz.Location = New System.Drawing.Point(201, 40)
        Me.txtLz.Name = "txtLz"
        Me.txtLz.Size = New System.Drawing.Size(66, 20)
        Me.txtLz.TabIndex = 355
        '
        'txtLy
        '
        Me.txtLy.Location = New System.Drawing.Point(129, 40)
        Me.txtLy.Name = "txtLy"
        Me.txtLy.Size = New System.Drawing.Size(66, 20)
        Me.txtLy.TabIndex = 354
        '
        'txtLx
        '
        Me.txtLx.Location = New System.Drawing.Point(57, 39)
        Me.txtLx.Name = "txtLx"
        Me.txtLx.Size = New System.Drawing.Size(66, 20)
        Me.txtLx.TabIndex = 353
        '
        'btnSetTarget
        '
        Me.btnSetTarget.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSetTarget.Location = New System.Drawing.Point(11, 37)
        Me.btnSetTarget.Name = "btnSetTarget"
        Me.btnSetTarget.Size = New System.Drawing.Size(40, 23)
        Me.btnSetTarget.TabIndex = 352
        Me.btnSetTarget.Text = "Set"
        Me.btnSetTarget.UseVisualStyleBackColor = True
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(227, 23)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(14, 13)
        Me.Label20.TabIndex = 351
        Me.Label20.Text = "Z"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(155, 23)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(14, 13)
        Me.Label21.TabIndex = 350
        Me.Label21.Text = "Y"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(80, 23)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(14, 13)
        Me.Label22.TabIndex = 349
        Me.Label22.Text = "X"
        '
        'txtTz
        '
        Me.txtTz.Location = New System.Drawing.Point(201, 40)
        Me.txtTz.Name = "txtTz"
        Me.txtTz.Size = New System.Drawing.Size(66, 20)
        Me.txtTz.TabIndex = 348
        '
        'txtTy
        '
        Me.txtTy.Location = New System.Drawing.Point(129, 40)
        Me.txtTy.Name = "txtTy"
        Me.txtTy.Size = New System.Drawing.Size(66, 20)
        Me.txtTy.TabIndex = 347
        '
        'txtTx
        '
        Me.txtTx.Location = New System.Drawing.Point(57, 39)
        Me.txtTx.Name = "txtTx"
        Me.txtTx.Size = New System.Drawing.Size(66, 20)
        Me.txtTx.TabIndex = 346
        '
        'btnSetViewPoint
        '
        Me.btnSetViewPoint.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSetViewPoint.Location = New System.Drawing.Point(11, 38)
        Me.btnSetViewPoint.Name = "btnSetViewPoint"
        Me.btnSetViewPoint.Size = New System.Drawing.Size(40, 23)
        Me.btnSetViewPoint.TabIndex = 345
        Me.btnSetViewPoint.Text = "Set"
        Me.btnSetViewPoint.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(227, 23)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(14, 13)
        Me.Label15.TabIndex = 344
        Me.Label15.Text = "Z"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(155, 23)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(14, 13)
        Me.Label17.TabIndex = 343
        Me.Label17.Text = "Y"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(80, 23)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(14, 13)
        Me.Label19.TabIndex = 342
        Me.Label19.Text = "X"
        '
        'txtVz
        '
        Me.txtVz.Location = New System.Drawing.Point(201, 39)
        Me.txtVz.Name = "txtVz"
        Me.txtVz.Size = New System.Drawing.Size(66, 20)
        Me.txtVz.TabIndex = 341
        '
        'txtVy
        '
        Me.txtVy.Location = New System.Drawing.Point(129, 39)
        Me.txtVy.Name = "txtVy"
        Me.txtVy.Size = New System.Drawing.Size(66, 20)
        Me.txtVy.TabIndex = 340
        '
        'txtVx
        '
        Me.txtVx.Location = New System.Drawing.Point(57, 39)
        Me.txtVx.Name = "txtVx"
        Me.txtVx.Size = New System.Drawing.Size(66, 20)
        Me.txtVx.TabIndex = 339
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.Alrinor3DDisto
        Me.PictureBox1.Location = New System.Drawing.Point(389, 27)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(161, 165)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 338
        Me.PictureBox1.TabStop = False
        '
        'lblTilt
        '
        Me.lblTilt.AutoSize = True
        Me.lblTilt.Location = New System.Drawing.Point(200, 62)
        Me.lblTilt.Name = "lblTilt"
        Me.lblTilt.Size = New System.Drawing.Size(33, 13)
        Me.lblTilt.TabIndex = 337
        Me.lblTilt.Text = "value"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(176, 62)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(24, 13)
        Me.Label18.TabIndex = 336
        Me.Label18.Text = "Tilt:"
        '
        'lblPan
        '
        Me.lblPan.AutoSize = True
        Me.lblPan.Location = New System.Drawing.Point(125, 62)
        Me.lblPan.Name = "lblPan"
        Me.lblPan.Size = New System.Drawing.Size(33, 13)
        Me.lblPan.TabIndex = 335
        Me.lblPan.Text = "value"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(97, 62)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(29, 13)
        Me.Label16.TabIndex = 334
        Me.Label16.Text = "Pan:"
        '
        'lblAlpha
        '
        Me.lblAlpha.AutoSize = True
        Me.lblAlpha.Location = New System.Drawing.Point(325, 62)
        Me.lblAlpha.Name = "lblAlpha"
        Me.lblAlpha.Size = New System.Drawing.Size(33, 13)
        Me.lblAlpha.TabIndex = 333
        Me.lblAlpha.Text = "value"
        Me.lblAlpha.Visible = False
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(274, 62)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(50, 13)
        Me.Label14.TabIndex = 332
        Me.Label14.Text = "Rotation:"
        Me.Label14.Visible = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(232, 14)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(14, 13)
        Me.Label11.TabIndex = 331
        Me.Label11.Text = "Z"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(160, 14)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(14, 13)
        Me.Label12.TabIndex = 330
        Me.Label12.Text = "Y"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(85, 14)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(14, 13)
        Me.Label13.TabIndex = 329
        Me.Label13.Text = "X"
        '
        'txZ
        '
        Me.txZ.Enabled = False
        Me.txZ.Location = New System.Drawing.Point(206, 31)
        Me.txZ.Name = "txZ"
        Me.txZ.Size = New System.Drawing.Size(66, 20)
        Me.txZ.TabIndex = 328
        '
        'txY
        '
        Me.txY.Enabled = False
        Me.txY.Location = New System.Drawing.Point(134, 31)
        Me.txY.Name = "txY"
        Me.txY.Size = New System.Drawing.Size(66, 20)
        Me.txY.TabIndex = 327
        '
        'txX
        '
        Me.txX.Enabled = False
        Me.txX.Location = New System.Drawing.Point(62, 30)
        Me.txX.Name = "txX"
        Me.txX.Size = New System.Drawing.Size(66, 20)
        Me.txX.TabIndex = 326
        '
        'btnToClipBoard
        '
        Me.btnToClipBoard.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnToClipBoard.Location = New System.Drawing.Point(173, 81)
        Me.btnToClipBoard.Name = "btnToClipBoard"
        Me.btnToClipBoard.Size = New System.Drawing.Size(98, 23)
        Me.btnToClipBoard.TabIndex = 325
        Me.btnToClipBoard.Text = "To ClipBoard"
        Me.btnToClipBoard.UseVisualStyleBackColor = True
        '
        'btnClear
        '
        Me.btnClear.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnClear.Location = New System.Drawing.Point(252, 22)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(25, 23)
        Me.btnClear.TabIndex = 324
        Me.btnClear.Text = "x"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(232, 14)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(14, 13)
        Me.Label3.TabIndex = 322
        Me.Label3.Text = "Z"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(160, 14)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(14, 13)
        Me.Label4.TabIndex = 321
        Me.Label4.Text = "Y"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(85, 14)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(14, 13)
        Me.Label9.TabIndex = 320
        Me.Label9.Text = "X"
        '
        'toZ
        '
        Me.toZ.Enabled = False
        Me.toZ.Location = New System.Drawing.Point(206, 31)
        Me.toZ.Name = "toZ"
        Me.toZ.Size = New System.Drawing.Size(66, 20)
        Me.toZ.TabIndex = 319
        '
        'toY
        '
        Me.toY.Enabled = False
        Me.toY.Location = New System.Drawing.Point(134, 31)
        Me.toY.Name = "toY"
        Me.toY.Size = New System.Drawing.Size(66, 20)
        Me.toY.TabIndex = 318
        '
        'toX
        '
        Me.toX.Enabled = False
        Me.toX.Location = New System.Drawing.Point(62, 30)
        Me.toX.Name = "toX"
        Me.toX.Size = New System.Drawing.Size(66, 20)
        Me.toX.TabIndex = 317
        '
        'cbxUseOrigin
        '
        Me.cbxUseOrigin.AutoSize = True
        Me.cbxUseOrigin.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxUseOrigin.Location = New System.Drawing.Point(9, 84)
        Me.cbxUseOrigin.Name = "cbxUseOrigin"
        Me.cbxUseOrigin.Size = New System.Drawing.Size(103, 18)
        Me.cbxUseOrigin.TabIndex = 316
        Me.cbxUseOrigin.Text = "Use Calibration"
        Me.cbxUseOrigin.UseVisualStyleBackColor = True
        '
        'btnSetXAxis
        '
        Me.btnSetXAxis.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSetXAxis.Location = New System.Drawing.Point(5, 30)
        Me.btnSetXAxis.Name = "btnSetXAxis"
        Me.btnSetXAxis.Size = New System.Drawing.Size(51, 23)
        Me.btnSetXAxis.TabIndex = 315
        Me.btnSetXAxis.Text = "Set"
        Me.btnSetXAxis.UseVisualStyleBackColor = True
        '
        'btnSetOrigin
        '
        Me.btnSetOrigin.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSetOrigin.Location = New System.Drawing.Point(6, 29)
        Me.btnSetOrigin.Name = "btnSetOrigin"
        Me.btnSetOrigin.Size = New System.Drawing.Size(50, 23)
        Me.btnSetOrigin.TabIndex = 314
        Me.btnSetOrigin.Text = "Set"
        Me.btnSetOrigin.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(231, 22)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(14, 13)
        Me.Label8.TabIndex = 313
        Me.Label8.Text = "Z"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(159, 22)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(14, 13)
        Me.Label7.TabIndex = 312
        Me.Label7.Text = "Y"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(84, 22)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(14, 13)
        Me.Label5.TabIndex = 311
        Me.Label5.Text = "X"
        '
        'btnAddLine
        '
        Me.btnAddLine.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAddLine.Location = New System.Drawing.Point(191, 22)
        Me.btnAddLine.Name = "btnAddLine"
        Me.btnAddLine.Size = New System.Drawing.Size(55, 23)
        Me.btnAddLine.TabIndex = 310
        Me.btnAddLine.Text = "Add Line"
        Me.btnAddLine.UseVisualStyleBackColor = True
        '
        'tz
        '
        Me.tz.Location = New System.Drawing.Point(205, 39)
        Me.tz.Name = "tz"
        Me.tz.Size = New System.Drawing.Size(66, 20)
        Me.tz.TabIndex = 308
        '
        'ty
        '
        Me.ty.Location = New System.Drawing.Point(133, 39)
        Me.ty.Name = "ty"
        Me.ty.Size = New System.Drawing.Size(66, 20)
        Me.ty.TabIndex = 307
        '
        'tx
        '
        Me.tx.Location = New System.Drawing.Point(61, 38)
        Me.tx.Name = "tx"
        Me.tx.Size = New System.Drawing.Size(66, 20)
        Me.tx.TabIndex = 306
        '
        'rtxtNotes
        '
        Me.rtxtNotes.Location = New System.Drawing.Point(9, 46)
        Me.rtxtNotes.Name = "rtxtNotes"
        Me.rtxtNotes.Size = New System.Drawing.Size(271, 143)
        Me.rtxtNotes.TabIndex = 305
        Me.rtxtNotes.Text = ""
        '
        'btnCompOff
        '
        Me.btnCompOff.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCompOff.Location = New System.Drawing.Point(84, 165)
        Me.btnCompOff.Name = "btnCompOff"
        Me.btnCompOff.Size = New System.Drawing.Size(52, 23)
        Me.btnCompOff.TabIndex = 304
        Me.btnCompOff.Text = "Off"
        Me.btnCompOff.UseVisualStyleBackColor = True
        '
        'btnCompOnFINE
        '
        Me.btnCompOnFINE.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCompOnFINE.Location = New System.Drawing.Point(200, 165)
        Me.btnCompOnFINE.Name = "btnCompOnFINE"
        Me.btnCompOnFINE.Size = New System.Drawing.Size(52, 23)
        Me.btnCompOnFINE.TabIndex = 303
        Me.btnCompOnFINE.Text = "On Fine"
        Me.btnCompOnFINE.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(129, 149)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 13)
        Me.Label1.TabIndex = 302
        Me.Label1.Text = "Compensator:"
        '
        'btnCompOnSTD
        '
        Me.btnCompOnSTD.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCompOnSTD.Location = New System.Drawing.Point(142, 165)
        Me.btnCompOnSTD.Name = "btnCompOnSTD"
        Me.btnCompOnSTD.Size = New System.Drawing.Size(52, 23)
        Me.btnCompOnSTD.TabIndex = 301
        Me.btnCompOnSTD.Text = "On"
        Me.btnCompOnSTD.UseVisualStyleBackColor = True
        '
        'btnXYZ
        '
        Me.btnXYZ.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnXYZ.Location = New System.Drawing.Point(5, 36)
        Me.btnXYZ.Name = "btnXYZ"
        Me.btnXYZ.Size = New System.Drawing.Size(50, 23)
        Me.btnXYZ.TabIndex = 300
        Me.btnXYZ.Text = "Measure"
        Me.btnXYZ.UseVisualStyleBackColor = True
        '
        'btnLaserOff
        '
        Me.btnLaserOff.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnLaserOff.Location = New System.Drawing.Point(175, 121)
        Me.btnLaserOff.Name = "btnLaserOff"
        Me.btnLaserOff.Size = New System.Drawing.Size(98, 23)
        Me.btnLaserOff.TabIndex = 299
        Me.btnLaserOff.Text = "Laser Off"
        Me.btnLaserOff.UseVisualStyleBackColor = True
        '
        'btnLaserOn
        '
        Me.btnLaserOn.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnLaserOn.Location = New System.Drawing.Point(67, 121)
        Me.btnLaserOn.Name = "btnLaserOn"
        Me.btnLaserOn.Size = New System.Drawing.Size(98, 23)
        Me.btnLaserOn.TabIndex = 298
        Me.btnLaserOn.Text = "Laser On"
        Me.btnLaserOn.UseVisualStyleBackColor = True
        '
        'btnGSIoff
        '
        Me.btnGSIoff.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnGSIoff.Location = New System.Drawing.Point(175, 92)
        Me.btnGSIoff.Name = "btnGSIoff"
        Me.btnGSIoff.Size = New System.Drawing.Size(98, 23)
        Me.btnGSIoff.TabIndex = 297
        Me.btnGSIoff.Text = "GSI Off"
        Me.btnGSIoff.UseVisualStyleBackColor = True
        '
        'btnGSIon
        '
        Me.btnGSIon.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnGSIon.Location = New System.Drawing.Point(67, 92)
        Me.btnGSIon.Name = "btnGSIon"
        Me.btnGSIon.Size = New System.Drawing.Size(98, 23)
        Me.btnGSIon.TabIndex = 296
        Me.btnGSIon.Text = "GSI On"
        Me.btnGSIon.UseVisualStyleBackColor = True
        '
        'cmbPorts
        '
        Me.cmbPorts.FormattingEnabled = True
        Me.cmbPorts.Location = New System.Drawing.Point(44, 33)
        Me.cmbPorts.Name = "cmbPorts"
        Me.cmbPorts.Size = New System.Drawing.Size(70, 21)
        Me.cmbPorts.TabIndex = 295
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(13, 38)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(29, 13)
        Me.Label6.TabIndex = 294
        Me.Label6.Text = "Port:"
        '
        'btnConnect
        '
        Me.btnConnect.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnConnect.Location = New System.Drawing.Point(124, 33)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(98, 23)
        Me.btnConnect.TabIndex = 292
        Me.btnConnect.Text = "Connect"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'btnHelp
        '
        Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnHelp.Location = New System.Drawing.Point(124, 62)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(98, 23)
        Me.btnHelp.TabIndex = 388
        Me.btnHelp.Text = "Quick Start Guide"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ToolStripMenuItem1})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(649, 28)
        Me.MenuStrip1.TabIndex = 389
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadToolStripMenuItem, Me.SaveToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(44, 24)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'LoadToolStripMenuItem
        '
        Me.LoadToolStripMenuItem.Name = "LoadToolStripMenuItem"
        Me.LoadToolStripMenuItem.Size = New System.Drawing.Size(147, 24)
        Me.LoadToolStripMenuItem.Text = "Load Data"
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(147, 24)
        Me.SaveToolStripMenuItem.Text = "Save Data"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WwwcooluxcomToolStripMenuItem, Me.ToolStripSeparator1, Me.RevToolStripMenuItem})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(28, 24)
        Me.ToolStripMenuItem1.Text = "?"
        '
        'WwwcooluxcomToolStripMenuItem
        '
        Me.WwwcooluxcomToolStripMenuItem.Name = "WwwcooluxcomToolStripMenuItem"
        Me.WwwcooluxcomToolStripMenuItem.Size = New System.Drawing.Size(277, 22)
        Me.WwwcooluxcomToolStripMenuItem.Text = "http://www.mediaserver.example/"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(187, 6)
        '
        'RevToolStripMenuItem
        '
        Me.RevToolStripMenuItem.Name = "RevToolStripMenuItem"
        Me.RevToolStripMenuItem.Size = New System.Drawing.Size(190, 24)
        Me.RevToolStripMenuItem.Text = "Rev 1"
        '
        'btnGotoLine
        '
        Me.btnGotoLine.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnGotoLine.Location = New System.Drawing.Point(9, 22)
        Me.btnGotoLine.Name = "btnGotoLine"
        Me.btnGotoLine.Size = New System.Drawing.Size(47, 23)
        Me.btnGotoLine.TabIndex = 390
        Me.btnGotoLine.Text = "Goto"
        Me.btnGotoLine.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'txtIP
        '
        Me.txtIP.Location = New System.Drawing.Point(33, 83)
        Me.txtIP.Name = "txtIP"
        Me.txtIP.Size = New System.Drawing.Size(88, 20)
        Me.txtIP.TabIndex = 391
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(10, 86)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(17, 13)
        Me.Label32.TabIndex = 392
        Me.Label32.Text = "IP"
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(139, 86)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(64, 13)
        Me.Label33.TabIndex = 393
        Me.Label33.Text = "1 m = 1 Unit"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnSetViewPoint)
        Me.GroupBox1.Controls.Add(Me.txtVx)
        Me.GroupBox1.Controls.Add(Me.txtVy)
        Me.GroupBox1.Controls.Add(Me.txtVz)
        Me.GroupBox1.Controls.Add(Me.Label19)
        Me.GroupBox1.Controls.Add(Me.Label17)
        Me.GroupBox1.Controls.Add(Me.Label15)
        Me.GroupBox1.Controls.Add(Me.btnGoto1)
        Me.GroupBox1.Location = New System.Drawing.Point(307, 198)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(331, 84)
        Me.GroupBox1.TabIndex = 394
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "View Point Location (Lens Center)"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnSetTarget)
        Me.GroupBox2.Controls.Add(Me.txtTx)
        Me.GroupBox2.Controls.Add(Me.txtTy)
        Me.GroupBox2.Controls.Add(Me.txtTz)
        Me.GroupBox2.Controls.Add(Me.Label22)
        Me.GroupBox2.Controls.Add(Me.Label21)
        Me.GroupBox2.Controls.Add(Me.Label20)
        Me.GroupBox2.Controls.Add(Me.btnGoto2)
        Me.GroupBox2.Location = New System.Drawing.Point(307, 288)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(331, 84)
        Me.GroupBox2.TabIndex = 395
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Target Location (Projected Image Center)"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.btnSetLeft)
        Me.GroupBox3.Controls.Add(Me.txtLx)
        Me.GroupBox3.Controls.Add(Me.txtLy)
        Me.GroupBox3.Controls.Add(Me.txtLz)
        Me.GroupBox3.Controls.Add(Me.Label28)
        Me.GroupBox3.Controls.Add(Me.Label27)
        Me.GroupBox3.Controls.Add(Me.Label26)
        Me.GroupBox3.Controls.Add(Me.btnGoto3)
        Me.GroupBox3.Location = New System.Drawing.Point(307, 378)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(331, 84)
        Me.GroupBox3.TabIndex = 396
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Left Location (Projected Image Center Left Edge)"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label25)
        Me.GroupBox4.Controls.Add(Me.txtRx)
        Me.GroupBox4.Controls.Add(Me.txtRy)
        Me.GroupBox4.Controls.Add(Me.txtRz)
        Me.GroupBox4.Controls.Add(Me.Label24)
        Me.GroupBox4.Controls.Add(Me.Label23)
        Me.GroupBox4.Controls.Add(Me.btnSetRight)
        Me.GroupBox4.Controls.Add(Me.btnGoto4)
        Me.GroupBox4.Location = New System.Drawing.Point(307, 468)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(331, 84)
        Me.GroupBox4.TabIndex = 397
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Right Location (Projected Image Center Right Edge)"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.lblLens)
        Me.GroupBox5.Controls.Add(Me.Label2)
        Me.GroupBox5.Controls.Add(Me.btnCalculateRoll)
        Me.GroupBox5.Controls.Add(Me.btnCalcFov)
        Me.GroupBox5.Controls.Add(Me.Label29)
        Me.GroupBox5.Controls.Add(Me.lblFov)
        Me.GroupBox5.Controls.Add(Me.lblRoll)
        Me.GroupBox5.Controls.Add(Me.Label33)
        Me.GroupBox5.Controls.Add(Me.numSite)
        Me.GroupBox5.Controls.Add(Me.Label31)
        Me.GroupBox5.Controls.Add(Me.Label10)
        Me.GroupBox5.Controls.Add(Me.Label32)
        Me.GroupBox5.Controls.Add(Me.numDevice)
        Me.GroupBox5.Controls.Add(Me.txtIP)
        Me.GroupBox5.Controls.Add(Me.Label30)
        Me.GroupBox5.Controls.Add(Me.btnUpdate)
        Me.GroupBox5.Location = New System.Drawing.Point(307, 558)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(331, 116)
        Me.GroupBox5.TabIndex = 398
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Right Location"
        '
        'lblLens
        '
        Me.lblLens.AutoSize = True
        Me.lblLens.Location = New System.Drawing.Point(107, 29)
        Me.lblLens.Name = "lblLens"
        Me.lblLens.Size = New System.Drawing.Size(33, 13)
        Me.lblLens.TabIndex = 395
        Me.lblLens.Text = "value"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(76, 29)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(33, 13)
        Me.Label2.TabIndex = 394
        Me.Label2.Text = "Lens:"
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.btnSetOrigin)
        Me.GroupBox6.Controls.Add(Me.toX)
        Me.GroupBox6.Controls.Add(Me.toY)
        Me.GroupBox6.Controls.Add(Me.toZ)
        Me.GroupBox6.Controls.Add(Me.Label9)
        Me.GroupBox6.Controls.Add(Me.Label4)
        Me.GroupBox6.Controls.Add(Me.Label3)
        Me.GroupBox6.Location = New System.Drawing.Point(12, 326)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(288, 66)
        Me.GroupBox6.TabIndex = 395
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Origin [0,0,0]"
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.btnSetXAxis)
        Me.GroupBox7.Controls.Add(Me.txX)
        Me.GroupBox7.Controls.Add(Me.txY)
        Me.GroupBox7.Controls.Add(Me.txZ)
        Me.GroupBox7.Controls.Add(Me.Label13)
        Me.GroupBox7.Controls.Add(Me.Label12)
        Me.GroupBox7.Controls.Add(Me.Label11)
        Me.GroupBox7.Location = New System.Drawing.Point(12, 396)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(288, 66)
        Me.GroupBox7.TabIndex = 396
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Positive X Axis"
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.ty)
        Me.GroupBox8.Controls.Add(Me.btnXYZ)
        Me.GroupBox8.Controls.Add(Me.tx)
        Me.GroupBox8.Controls.Add(Me.tz)
        Me.GroupBox8.Controls.Add(Me.Label5)
        Me.GroupBox8.Controls.Add(Me.Label7)
        Me.GroupBox8.Controls.Add(Me.Label8)
        Me.GroupBox8.Controls.Add(Me.cbxUseOrigin)
        Me.GroupBox8.Controls.Add(Me.btnToClipBoard)
        Me.GroupBox8.Controls.Add(Me.Label16)
        Me.GroupBox8.Controls.Add(Me.lblPan)
        Me.GroupBox8.Controls.Add(Me.Label18)
        Me.GroupBox8.Controls.Add(Me.lblTilt)
        Me.GroupBox8.Location = New System.Drawing.Point(12, 198)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(289, 122)
        Me.GroupBox8.TabIndex = 396
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Setup"
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.rtxtNotes)
        Me.GroupBox9.Controls.Add(Me.btnAddLine)
        Me.GroupBox9.Controls.Add(Me.btnClear)
        Me.GroupBox9.Controls.Add(Me.btnGotoLine)
        Me.GroupBox9.Location = New System.Drawing.Point(12, 468)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(288, 206)
        Me.GroupBox9.TabIndex = 397
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "Records"
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(649, 686)
        Me.Controls.Add(Me.GroupBox9)
        Me.Controls.Add(Me.GroupBox8)
        Me.Controls.Add(Me.GroupBox7)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnCoarse)
        Me.Controls.Add(Me.btnFine)
        Me.Controls.Add(Me.bup)
        Me.Controls.Add(Me.bdown)
        Me.Controls.Add(Me.bright)
        Me.Controls.Add(Me.bleft)
        Me.Controls.Add(Me.lblAlpha)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.btnCompOff)
        Me.Controls.Add(Me.btnCompOnFINE)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnCompOnSTD)
        Me.Controls.Add(Me.btnLaserOff)
        Me.Controls.Add(Me.btnLaserOn)
        Me.Controls.Add(Me.btnGSIoff)
        Me.Controls.Add(Me.btnGSIon)
        Me.Controls.Add(Me.cmbPorts)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Main"
        Me.Text = "Pandoras Box Alrinor 3D Disto"
        CType(Me.numDevice, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numSite, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCoarse As System.Windows.Forms.Button
    Friend WithEvents btnFine As System.Windows.Forms.Button
    Friend WithEvents bup As System.Windows.Forms.Button
    Friend WithEvents bdown As System.Windows.Forms.Button
    Friend WithEvents bright As System.Windows.Forms.Button
    Friend WithEvents bleft As System.Windows.Forms.Button
    Friend WithEvents btnGoto4 As System.Windows.Forms.Button
    Friend WithEvents btnGoto3 As System.Windows.Forms.Button
    Friend WithEvents btnGoto2 As System.Windows.Forms.Button
    Friend WithEvents btnGoto1 As System.Windows.Forms.Button
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents numDevice As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents numSite As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblRoll As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents lblFov As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents btnCalculateRoll As System.Windows.Forms.Button
    Friend WithEvents btnCalcFov As System.Windows.Forms.Button
    Friend WithEvents btnSetRight As System.Windows.Forms.Button
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents txtRz As System.Windows.Forms.TextBox
    Friend WithEvents txtRy As System.Windows.Forms.TextBox
    Friend WithEvents txtRx As System.Windows.Forms.TextBox
    Friend WithEvents btnSetLeft As System.Windows.Forms.Button
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents txtLz As System.Windows.Forms.TextBox
    Friend WithEvents txtLy As System.Windows.Forms.TextBox
    Friend WithEvents txtLx As System.Windows.Forms.TextBox
    Friend WithEvents btnSetTarget As System.Windows.Forms.Button
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents txtTz As System.Windows.Forms.TextBox
    Friend WithEvents txtTy As System.Windows.Forms.TextBox
    Friend WithEvents txtTx As System.Windows.Forms.TextBox
    Friend WithEvents btnSetViewPoint As System.Windows.Forms.Button
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtVz As System.Windows.Forms.TextBox
    Friend WithEvents txtVy As System.Windows.Forms.TextBox
    Friend WithEvents txtVx As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblTilt As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents lblPan As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents lblAlpha As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txZ As System.Windows.Forms.TextBox
    Friend WithEvents txY As System.Windows.Forms.TextBox
    Friend WithEvents txX As System.Windows.Forms.TextBox
    Friend WithEvents btnToClipBoard As System.Windows.Forms.Button
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents toZ As System.Windows.Forms.TextBox
    Friend WithEvents toY As System.Windows.Forms.TextBox
    Friend WithEvents toX As System.Windows.Forms.TextBox
    Friend WithEvents cbxUseOrigin As System.Windows.Forms.CheckBox
    Friend WithEvents btnSetXAxis As System.Windows.Forms.Button
    Friend WithEvents btnSetOrigin As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnAddLine As System.Windows.Forms.Button
    Friend WithEvents tz As System.Windows.Forms.TextBox
    Friend WithEvents ty As System.Windows.Forms.TextBox
    Friend WithEvents tx As System.Windows.Forms.TextBox
    Friend WithEvents rtxtNotes As System.Windows.Forms.RichTextBox
    Friend WithEvents btnCompOff As System.Windows.Forms.Button
    Friend WithEvents btnCompOnFINE As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnCompOnSTD As System.Windows.Forms.Button
    Friend WithEvents btnXYZ As System.Windows.Forms.Button
    Friend WithEvents btnLaserOff As System.Windows.Forms.Button
    Friend WithEvents btnLaserOn As System.Windows.Forms.Button
    Friend WithEvents btnGSIoff As System.Windows.Forms.Button
    Friend WithEvents btnGSIon As System.Windows.Forms.Button
    Friend WithEvents cmbPorts As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnGotoLine As System.Windows.Forms.Button
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WwwcooluxcomToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RevToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents txtIP As System.Windows.Forms.TextBox
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents lblLens As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label

End Class
