Partial Class Main
    Inherits System.Windows.Forms.Form

    Friend WithEvents X1050ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X1024ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X768ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X600ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X480ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ComboBox1 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripTextBoxName As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripLabel3 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripTextBoxXpos As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripLabel4 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripTextBoxYpos As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripLabel5 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripTextBoxWidth As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripLabel6 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripTextBoxHeight As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents X4096ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X2048ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X2000ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X2048ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X1024ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X1024ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X512ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X512ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X256ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X256ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X128ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X128ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X64ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PanelExport As System.Windows.Forms.Panel
    Friend WithEvents btnCancelExport As System.Windows.Forms.Button
    Friend WithEvents ToolStripLabel7 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmbFormat As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RevToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBoxDummy As System.Windows.Forms.TextBox
    Friend WithEvents DrawImageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowWrapZoneToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
