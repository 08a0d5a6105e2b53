Partial Class Main
    Inherits System.Windows.Forms.Form

    Friend WithEvents rbSingle As System.Windows.Forms.RadioButton
    Friend WithEvents rbBatch As System.Windows.Forms.RadioButton
    Friend WithEvents txtFile As System.Windows.Forms.TextBox
    Friend WithEvents btnFile As System.Windows.Forms.Button
    Friend WithEvents txtInputFolder As System.Windows.Forms.TextBox
    Friend WithEvents txtOutputFolder As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btniFolder As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnoFolder As System.Windows.Forms.Button
    Friend WithEvents PanelInput As System.Windows.Forms.Panel
    Friend WithEvents PanelOutput As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblProcessed As System.Windows.Forms.Label
    Friend WithEvents btnConvert As System.Windows.Forms.Button
    Friend WithEvents cmbPreset As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents numHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents numWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblFileInfo As System.Windows.Forms.Label
    Friend WithEvents btnBatch As System.Windows.Forms.Button
    Friend WithEvents cmbScaling As System.Windows.Forms.ComboBox
    Friend WithEvents cmbsmoothing As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ColorDialog As System.Windows.Forms.ColorDialog
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents lblAspect As System.Windows.Forms.Label
    Friend WithEvents cbxHighPerformance As System.Windows.Forms.CheckBox
    Friend WithEvents cbxFit As System.Windows.Forms.CheckBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents btnBG As System.Windows.Forms.Button
    Friend WithEvents cbxBG As System.Windows.Forms.CheckBox
    Friend WithEvents cmbFormat As System.Windows.Forms.ComboBox
    Friend WithEvents cbxResize As System.Windows.Forms.CheckBox
    Friend WithEvents btnToAVI As System.Windows.Forms.Button
    Friend WithEvents lblinfo As System.Windows.Forms.Label
    Friend WithEvents cbxMatch As System.Windows.Forms.CheckBox
    Friend WithEvents lbloutput As System.Windows.Forms.Label
    Friend WithEvents lblRev As System.Windows.Forms.Label
    Friend WithEvents btnMpegExport As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents cbxEvenFramesOnly As System.Windows.Forms.CheckBox
    Friend WithEvents cbxOddFramesOnly As System.Windows.Forms.CheckBox
    Friend WithEvents cbxIncludeSubFolders As System.Windows.Forms.CheckBox
    Friend WithEvents cbxDeleteInputImages As System.Windows.Forms.CheckBox
    Friend WithEvents btnFileRefresh As System.Windows.Forms.Button
    Friend WithEvents btnFolderRefresh As System.Windows.Forms.Button
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents rtxtBatch As System.Windows.Forms.RichTextBox
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents btnPauseResume As System.Windows.Forms.Button

End Class
