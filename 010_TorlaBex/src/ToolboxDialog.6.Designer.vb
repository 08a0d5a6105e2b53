Partial Class ToolboxDialog
    Inherits System.Windows.Forms.Form

    Friend WithEvents DuplicateMeshToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator36 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cbxSwapXY As System.Windows.Forms.CheckBox
    Friend WithEvents cbxShowMarkerIDs As System.Windows.Forms.CheckBox
    Friend WithEvents cbxMarkerOverlay As System.Windows.Forms.CheckBox
    Friend WithEvents OverlayObjectsDuringCalibrationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbxBounds As System.Windows.Forms.CheckBox
    Friend WithEvents cbxVertex As System.Windows.Forms.CheckBox
    Friend WithEvents cbxBackFaceSelection As System.Windows.Forms.CheckBox
    Friend WithEvents cbxGrid As System.Windows.Forms.CheckBox
    Friend WithEvents cbxOrigin As System.Windows.Forms.CheckBox
    Friend WithEvents cbxGizmo As System.Windows.Forms.CheckBox
    Friend WithEvents btnMarkerSnapToVertex As System.Windows.Forms.Button
    Friend WithEvents btnCalibrateMarker As System.Windows.Forms.Button
    Friend WithEvents btnDeleteAllMarkers As System.Windows.Forms.Button
    Friend WithEvents btnVertexSel As System.Windows.Forms.Button
    Friend WithEvents btnSoftSelCol As System.Windows.Forms.Button
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents btnSnapToSelectedVertex As System.Windows.Forms.Button
    Friend WithEvents TabPage9 As System.Windows.Forms.TabPage
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents numZ As System.Windows.Forms.NumericUpDown
    Friend WithEvents numAspect As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnRstOffset As System.Windows.Forms.Button
    Friend WithEvents btnRstZoom As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents numYOff As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents numXOff As System.Windows.Forms.NumericUpDown
    Friend WithEvents numZoom As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents numResX As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents numResY As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbxFOVReCall As System.Windows.Forms.CheckBox
    Friend WithEvents RBCoarseMode As System.Windows.Forms.RadioButton
    Friend WithEvents RBFineMode As System.Windows.Forms.RadioButton
    Friend WithEvents RBFinestMode As System.Windows.Forms.RadioButton
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents numMarkerScreenY As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents numMarkerScreenX As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbxMarkerSnap As System.Windows.Forms.CheckBox
    Friend WithEvents cbxCalibrationMode As System.Windows.Forms.CheckBox
    Friend WithEvents ResetAll2DPointsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator37 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator38 As System.Windows.Forms.ToolStripSeparator

End Class
