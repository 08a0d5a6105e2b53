<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WindowFixtureEditor
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WindowFixtureEditor))
        Me.PanelEdit = New System.Windows.Forms.Panel
        Me.trvFixtures = New System.Windows.Forms.TreeView
        Me.txtVendor = New System.Windows.Forms.TextBox
        Me.btnNew = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.RB0 = New System.Windows.Forms.RadioButton
        Me.btnStaticDMXValues = New System.Windows.Forms.Button
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtGap = New System.Windows.Forms.TextBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.txtAngle = New System.Windows.Forms.TextBox
        Me.txtSize = New System.Windows.Forms.TextBox
        Me.RB3 = New System.Windows.Forms.RadioButton
        Me.RB2 = New System.Windows.Forms.RadioButton
        Me.RB1 = New System.Windows.Forms.RadioButton
        Me.txtID = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtOffset = New System.Windows.Forms.TextBox
        Me.cbxAutoIncr = New System.Windows.Forms.CheckBox
        Me.txtChCount = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.cbxDMXOrder = New System.Windows.Forms.CheckBox
        Me.pbColor = New System.Windows.Forms.PictureBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnReset = New System.Windows.Forms.Button
        Me.btnMirrVert = New System.Windows.Forms.Button
        Me.btnMirrHor = New System.Windows.Forms.Button
        Me.btnCCW90 = New System.Windows.Forms.Button
        Me.btn90CW = New System.Windows.Forms.Button
        Me.txtName = New System.Windows.Forms.TextBox
        Me.btnDelete = New System.Windows.Forms.Button
        Me.btnEdit = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.txtdummy = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.PanelPatch = New System.Windows.Forms.Panel
        Me.pbGrid = New System.Windows.Forms.PictureBox
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NewFixtureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ImportpbxToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExportpbxToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.CHIDStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me.CHINVStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me.XStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me.YStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me.WStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me.HStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me.ColorDialog = New System.Windows.Forms.ColorDialog
        Me.PanelEdit.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.pbColor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelPatch.SuspendLayout()
        CType(Me.pbGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelEdit
        '
        Me.PanelEdit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelEdit.Controls.Add(Me.trvFixtures)
        Me.PanelEdit.Controls.Add(Me.txtVendor)
        Me.PanelEdit.Controls.Add(Me.btnNew)
        Me.PanelEdit.Controls.Add(Me.GroupBox1)
        Me.PanelEdit.Controls.Add(Me.txtChCount)
        Me.PanelEdit.Controls.Add(Me.Label5)
        Me.PanelEdit.Controls.Add(Me.cbxDMXOrder)
        Me.PanelEdit.Controls.Add(Me.pbColor)
        Me.PanelEdit.Controls.Add(Me.Label2)
        Me.PanelEdit.Controls.Add(Me.Label1)
        Me.PanelEdit.Controls.Add(Me.btnReset)
        Me.PanelEdit.Controls.Add(Me.btnMirrVert)
        Me.PanelEdit.Controls.Add(Me.btnMirrHor)
        Me.PanelEdit.Controls.Add(Me.btnCCW90)
        Me.PanelEdit.Controls.Add(Me.btn90CW)
        Me.PanelEdit.Controls.Add(Me.txtName)
        Me.PanelEdit.Controls.Add(Me.btnDelete)
        Me.PanelEdit.Controls.Add(Me.btnEdit)
        Me.PanelEdit.Controls.Add(Me.btnSave)
        Me.PanelEdit.Controls.Add(Me.txtdummy)
        Me.PanelEdit.Controls.Add(Me.Label6)
        Me.PanelEdit.Location = New System.Drawing.Point(534, 27)
        Me.PanelEdit.Name = "PanelEdit"
        Me.PanelEdit.Size = New System.Drawing.Size(206, 662)
        Me.PanelEdit.TabIndex = 0
        '
        'trvFixtures
        '
        Me.trvFixtures.HideSelection = False
        Me.trvFixtures.Location = New System.Drawing.Point(6, 19)
        Me.trvFixtures.Name = "trvFixtures"
        Me.trvFixtures.Size = New System.Drawing.Size(192, 175)
        Me.trvFixtures.TabIndex = 37
        '
        'txtVendor
        '
        Me.txtVendor.Location = New System.Drawing.Point(73, 203)
        Me.txtVendor.Name = "txtVendor"
        Me.txtVendor.Size = New System.Drawing.Size(98, 20)
        Me.txtVendor.TabIndex = 0
        Me.txtVendor.Text = "New Vendor"
        '
        'btnNew
        '
        Me.btnNew.Location = New System.Drawing.Point(6, 255)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(91, 23)
        Me.btnNew.TabIndex = 2
        Me.btnNew.Text = "New..."
        Me.btnNew.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RB0)
        Me.GroupBox1.Controls.Add(Me.btnStaticDMXValues)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.txtGap)
        Me.GroupBox1.Controls.Add(Me.Label16)
        Me.GroupBox1.Controls.Add(Me.Label15)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.Label14)
        Me.GroupBox1.Controls.Add(Me.txtAngle)
        Me.GroupBox1.Controls.Add(Me.txtSize)
        Me.GroupBox1.Controls.Add(Me.RB3)
        Me.GroupBox1.Controls.Add(Me.RB2)
        Me.GroupBox1.Controls.Add(Me.RB1)
        Me.GroupBox1.Controls.Add(Me.txtID)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.txtOffset)
        Me.GroupBox1.Controls.Add(Me.cbxAutoIncr)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 347)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(190, 219)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Fixture Channel ID"
        '
        'RB0
        '
        Me.RB0.Checked = True
        Me.RB0.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB0.Location = New System.Drawing.Point(155, 75)
        Me.RB0.Name = "RB0"
        Me.RB0.Size = New System.Drawing.Size(29, 18)
        Me.RB0.TabIndex = 6
        Me.RB0.TabStop = True
        Me.RB0.Text = "R"
        Me.RB0.UseVisualStyleBackColor = True
        '
        'btnStaticDMXValues
        '
        Me.btnStaticDMXValues.Location = New System.Drawing.Point(10, 190)
        Me.btnStaticDMXValues.Name = "btnStaticDMXValues"
        Me.btnStaticDMXValues.Size = New System.Drawing.Size(171, 23)
        Me.btnStaticDMXValues.TabIndex = 11
        Me.btnStaticDMXValues.Text = "Static DMX Values ..."
        Me.btnStaticDMXValues.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(122, 108)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(27, 13)
        Me.Label7.TabIndex = 39
        Me.Label7.Text = "Gap"
        Me.Label7.Visible = False
        '
        'txtGap
        '
        Me.txtGap.Location = New System.Drawing.Point(150, 105)
        Me.txtGap.Name = "txtGap"
        Me.txtGap.Size = New System.Drawing.Size(31, 20)
        Me.txtGap.TabIndex = 8
        Me.txtGap.Text = "3"
        Me.txtGap.Visible = False
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(169, 141)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(15, 13)
        Me.Label16.TabIndex = 37
        Me.Label16.Text = "%"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(169, 167)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(11, 13)
        Me.Label15.TabIndex = 36
        Me.Label15.Text = "°"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(7, 167)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(71, 13)
        Me.Label13.TabIndex = 35
        Me.Label13.Text = "Default Angle"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(7, 141)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(64, 13)
        Me.Label14.TabIndex = 34
        Me.Label14.Text = "Default Size"
        '
        'txtAngle
        '
        Me.txtAngle.Location = New System.Drawing.Point(123, 164)
        Me.txtAngle.Name = "txtAngle"
        Me.txtAngle.Size = New System.Drawing.Size(44, 20)
        Me.txtAngle.TabIndex = 10
        Me.txtAngle.Text = "0"
        '
        'txtSize
        '
        Me.txtSize.Location = New System.Drawing.Point(123, 138)
        Me.txtSize.Name = "txtSize"
        Me.txtSize.Size = New System.Drawing.Size(44, 20)
        Me.txtSize.TabIndex = 9
        Me.txtSize.Text = "500"
        '
        'RB3
        '
        Me.RB3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB3.Location = New System.Drawing.Point(101, 75)
        Me.RB3.Name = "RB3"
        Me.RB3.Size = New System.Drawing.Size(55, 18)
        Me.RB3.TabIndex = 5
        Me.RB3.Text = "RGBW"
        Me.RB3.UseVisualStyleBackColor = True
        '
        'RB2
        '
        Me.RB2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB2.Location = New System.Drawing.Point(56, 75)
        Me.RB2.Name = "RB2"
        Me.RB2.Size = New System.Drawing.Size(45, 18)
        Me.RB2.TabIndex = 4
        Me.RB2.Text = "CMY"
        Me.RB2.UseVisualStyleBackColor = True
        '
        'RB1
        '
        Me.RB1.Checked = True
        Me.RB1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB1.Location = New System.Drawing.Point(10, 75)
        Me.RB1.Name = "RB1"
        Me.RB1.Size = New System.Drawing.Size(40, 18)
        Me.RB1.TabIndex = 3
        Me.RB1.TabStop = True
        Me.RB1.Text = "RGB"
        Me.RB1.UseVisualStyleBackColor = True
        '
        'txtID
        '
        Me.txtID.Location = New System.Drawing.Point(123, 17)
        Me.txtID.Name = "txtID"
        Me.txtID.Size = New System.Drawing.Size(58, 20)
        Me.txtID.TabIndex = 1
        Me.txtID.Text = "1"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(7, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(43, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Start ID"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(7, 46)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(77, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Channel Offset"
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(123, 43)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.Size = New System.Drawing.Size(58, 20)
        Me.txtOffset.TabIndex = 2
        Me.txtOffset.Text = "3"
        '
        'cbxAutoIncr
        '
        Me.cbxAutoIncr.AutoSize = True
        Me.cbxAutoIncr.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxAutoIncr.Location = New System.Drawing.Point(10, 107)
        Me.cbxAutoIncr.Name = "cbxAutoIncr"
        Me.cbxAutoIncr.Size = New System.Drawing.Size(118, 18)
        Me.cbxAutoIncr.TabIndex = 7
        Me.cbxAutoIncr.Text = "Auto Increment ID"
        Me.cbxAutoIncr.UseVisualStyleBackColor = True
        '
        'txtChCount
        '
        Me.txtChCount.Location = New System.Drawing.Point(129, 318)
        Me.txtChCount.Name = "txtChCount"
        Me.txtChCount.Size = New System.Drawing.Size(58, 20)
        Me.txtChCount.TabIndex = 6
        Me.txtChCount.Text = "1"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(7, 321)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(111, 13)
        Me.Label5.TabIndex = 32
        Me.Label5.Text = "Fixture Channel Count"
        '
        'cbxDMXOrder
        '
        Me.cbxDMXOrder.AutoSize = True
        Me.cbxDMXOrder.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDMXOrder.Location = New System.Drawing.Point(114, 636)
        Me.cbxDMXOrder.Name = "cbxDMXOrder"
        Me.cbxDMXOrder.Size = New System.Drawing.Size(85, 18)
        Me.cbxDMXOrder.TabIndex = 13
        Me.cbxDMXOrder.Text = "DMX Order"
        Me.cbxDMXOrder.UseVisualStyleBackColor = True
        '
        'pbColor
        '
        Me.pbColor.BackColor = System.Drawing.Color.FromArgb(CType(CType(114, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.pbColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbColor.Location = New System.Drawing.Point(177, 204)
        Me.pbColor.Name = "pbColor"
        Me.pbColor.Size = New System.Drawing.Size(19, 19)
        Me.pbColor.TabIndex = 2
        Me.pbColor.TabStop = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 13)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "Fixture Library"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 232)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 13)
        Me.Label1.TabIndex = 27
        Me.Label1.Text = "Fixture Type"
        '
        'btnReset
        '
        Me.btnReset.Location = New System.Drawing.Point(6, 630)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(91, 23)
        Me.btnReset.TabIndex = 12
        Me.btnReset.Text = "Reset"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'btnMirrVert
        '
        Me.btnMirrVert.Location = New System.Drawing.Point(109, 601)
        Me.btnMirrVert.Name = "btnMirrVert"
        Me.btnMirrVert.Size = New System.Drawing.Size(87, 23)
        Me.btnMirrVert.TabIndex = 11
        Me.btnMirrVert.Text = "Mirror Vertical"
        Me.btnMirrVert.UseVisualStyleBackColor = True
        '
        'btnMirrHor
        '
        Me.btnMirrHor.Location = New System.Drawing.Point(6, 601)
        Me.btnMirrHor.Name = "btnMirrHor"
        Me.btnMirrHor.Size = New System.Drawing.Size(91, 23)
        Me.btnMirrHor.TabIndex = 10
        Me.btnMirrHor.Text = "Mirror Horizontal"
        Me.btnMirrHor.UseVisualStyleBackColor = True
        '
        'btnCCW90
        '
        Me.btnCCW90.Location = New System.Drawing.Point(109, 572)
        Me.btnCCW90.Name = "btnCCW90"
        Me.btnCCW90.Size = New System.Drawing.Size(87, 23)
        Me.btnCCW90.TabIndex = 9
        Me.btnCCW90.Text = "Rotate 90° <-"
        Me.btnCCW90.UseVisualStyleBackColor = True
        '
        'btn90CW
        '
        Me.btn90CW.Location = New System.Drawing.Point(6, 572)
        Me.btn90CW.Name = "btn90CW"
        Me.btn90CW.Size = New System.Drawing.Size(91, 23)
        Me.btn90CW.TabIndex = 8
        Me.btn90CW.Text = "Rotate 90° ->"
        Me.btn90CW.UseVisualStyleBackColor = True
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(73, 229)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(98, 20)
        Me.txtName.TabIndex = 1
        Me.txtName.Text = "New Fixture"
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(109, 284)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(87, 23)
        Me.btnDelete.TabIndex = 5
        Me.btnDelete.Text = "Delete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnEdit
        '
        Me.btnEdit.Location = New System.Drawing.Point(6, 284)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(91, 23)
        Me.btnEdit.TabIndex = 4
        Me.btnEdit.Text = "Edit"
        Me.btnEdit.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(109, 255)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(87, 23)
        Me.btnSave.TabIndex = 3
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'txtdummy
        '
        Me.txtdummy.Font = New System.Drawing.Font("Microsoft Sans Serif", 2.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtdummy.Location = New System.Drawing.Point(13, 233)
        Me.txtdummy.Name = "txtdummy"
        Me.txtdummy.Size = New System.Drawing.Size(12, 11)
        Me.txtdummy.TabIndex = 34
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(3, 206)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(72, 13)
        Me.Label6.TabIndex = 36
        Me.Label6.Text = "Vendor Name"
        '
        'PanelPatch
        '
        Me.PanelPatch.AutoScroll = True
        Me.PanelPatch.Controls.Add(Me.pbGrid)
        Me.PanelPatch.Location = New System.Drawing.Point(0, 27)
        Me.PanelPatch.Name = "PanelPatch"
        Me.PanelPatch.Size = New System.Drawing.Size(501, 286)
        Me.PanelPatch.TabIndex = 21
        '
        'pbGrid
        '
        Me.pbGrid.BackColor = System.Drawing.Color.White
        Me.pbGrid.Location = New System.Drawing.Point(3, 3)
        Me.pbGrid.Name = "pbGrid"
        Me.pbGrid.Size = New System.Drawing.Size(242, 215)
        Me.pbGrid.TabIndex = 1
        Me.pbGrid.TabStop = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(746, 24)
        Me.MenuStrip1.TabIndex = 23
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'NewToolStripMenuItem
        '
        Me.NewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewFixtureToolStripMenuItem, Me.ImportpbxToolStripMenuItem, Me.ExportpbxToolStripMenuItem, Me.CloseToolStripMenuItem})
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        Me.NewToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.NewToolStripMenuItem.Text = "File"
        '
        'NewFixtureToolStripMenuItem
        '
        Me.NewFixtureToolStripMenuItem.Name = "NewFixtureToolStripMenuItem"
        Me.NewFixtureToolStripMenuItem.Size = New System.Drawing.Size(148, 22)
        Me.NewFixtureToolStripMenuItem.Text = "New Fixture"
        '
        'ImportpbxToolStripMenuItem
        '
        Me.ImportpbxToolStripMenuItem.Name = "ImportpbxToolStripMenuItem"
        Me.ImportpbxToolStripMenuItem.Size = New System.Drawing.Size(148, 22)
        Me.ImportpbxToolStripMenuItem.Text = "Import Fixture"
        '
        'ExportpbxToolStripMenuItem
        '
        Me.ExportpbxToolStripMenuItem.Name = "ExportpbxToolStripMenuItem"
        Me.ExportpbxToolStripMenuItem.Size = New System.Drawing.Size(148, 22)
        Me.ExportpbxToolStripMenuItem.Text = "Export Fixture"
        '
        'CloseToolStripMenuItem
        '
        Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        Me.CloseToolStripMenuItem.Size = New System.Drawing.Size(148, 22)
        Me.CloseToolStripMenuItem.Text = "Close"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CHIDStripStatusLabel, Me.CHINVStripStatusLabel, Me.XStripStatusLabel, Me.YStripStatusLabel, Me.WStripStatusLabel, Me.HStripStatusLabel})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 731)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.ManagerRenderMode
        Me.StatusStrip1.Size = New System.Drawing.Size(746, 22)
        Me.StatusStrip1.TabIndex = 24
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'CHIDStripStatusLabel
        '
        Me.CHIDStripStatusLabel.Name = "CHIDStripStatusLabel"
        Me.CHIDStripStatusLabel.Size = New System.Drawing.Size(39, 17)
        Me.CHIDStripStatusLabel.Text = "Ch ID:"
        '
        'CHINVStripStatusLabel
        '
        Me.CHINVStripStatusLabel.Name = "CHINVStripStatusLabel"
        Me.CHINVStripStatusLabel.Size = New System.Drawing.Size(41, 17)
        Me.CHINVStripStatusLabel.Text = "Mode:"
        '
        'XStripStatusLabel
        '
        Me.XStripStatusLabel.Name = "XStripStatusLabel"
        Me.XStripStatusLabel.Size = New System.Drawing.Size(20, 17)
        Me.XStripStatusLabel.Text = "X: "
        '
        'YStripStatusLabel
        '
        Me.YStripStatusLabel.Name = "YStripStatusLabel"
        Me.YStripStatusLabel.Size = New System.Drawing.Size(17, 17)
        Me.YStripStatusLabel.Text = "Y:"
        '
        'WStripStatusLabel
        '
        Me.WStripStatusLabel.Name = "WStripStatusLabel"
        Me.WStripStatusLabel.Size = New System.Drawing.Size(24, 17)
        Me.WStripStatusLabel.Text = "W: "
        '
        'HStripStatusLabel
        '
        Me.HStripStatusLabel.Name = "HStripStatusLabel"
        Me.HStripStatusLabel.Size = New System.Drawing.Size(22, 17)
        Me.HStripStatusLabel.Text = "H: "
        '
        'WindowFixtureEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(746, 753)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.PanelEdit)
        Me.Controls.Add(Me.PanelPatch)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "WindowFixtureEditor"
        Me.ShowInTaskbar = False
        Me.Text = "Fixture Editor"
        Me.TopMost = True
        Me.PanelEdit.ResumeLayout(False)
        Me.PanelEdit.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.pbColor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelPatch.ResumeLayout(False)
        CType(Me.pbGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PanelEdit As System.Windows.Forms.Panel
    Friend WithEvents txtID As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cbxAutoIncr As System.Windows.Forms.CheckBox
    Friend WithEvents PanelPatch As System.Windows.Forms.Panel
    Friend WithEvents pbGrid As System.Windows.Forms.PictureBox
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents NewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents WStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents HStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents XStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents YStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents btnMirrVert As System.Windows.Forms.Button
    Friend WithEvents btnMirrHor As System.Windows.Forms.Button
    Friend WithEvents btnCCW90 As System.Windows.Forms.Button
    Friend WithEvents btn90CW As System.Windows.Forms.Button
    Friend WithEvents CHIDStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pbColor As System.Windows.Forms.PictureBox
    Friend WithEvents ColorDialog As System.Windows.Forms.ColorDialog
    Friend WithEvents cbxDMXOrder As System.Windows.Forms.CheckBox
    Friend WithEvents CHINVStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents txtChCount As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents ImportpbxToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportpbxToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewFixtureToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtdummy As System.Windows.Forms.TextBox
    Friend WithEvents RB3 As System.Windows.Forms.RadioButton
    Friend WithEvents RB2 As System.Windows.Forms.RadioButton
    Friend WithEvents RB1 As System.Windows.Forms.RadioButton
    Friend WithEvents txtVendor As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents trvFixtures As System.Windows.Forms.TreeView
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtAngle As System.Windows.Forms.TextBox
    Friend WithEvents txtSize As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtGap As System.Windows.Forms.TextBox
    Friend WithEvents btnStaticDMXValues As System.Windows.Forms.Button
    Friend WithEvents RB0 As System.Windows.Forms.RadioButton

End Class
