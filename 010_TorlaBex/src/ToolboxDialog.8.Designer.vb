Partial Class ToolboxDialog
    Inherits System.Windows.Forms.Form

    Friend WithEvents ConvertObjectSequenceToMorphTargetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator25 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BatchConvertObjectToxFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator42 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MergeMultipleWarpFilesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OutputToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StretchLeftToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StretchRightToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrimaryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SecondaryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator30 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MoveToLeftOutputToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MoveToRightOutputToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator18 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExportAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator43 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExportMaskToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportAllObjectsAsSingleFilesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TestToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnPBLightUpdate As System.Windows.Forms.Button
    Friend WithEvents Label53 As System.Windows.Forms.Label
    Friend WithEvents numPBLightDevice As System.Windows.Forms.NumericUpDown
    Friend WithEvents numPBLightSite As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents btnUpdateCamLight As System.Windows.Forms.Button
    Friend WithEvents MeasureProjectorLocationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator44 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FlipUToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FlipVToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator45 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CreateFFDMeshToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CreateCircularDomeMasterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CircularSphericalMapToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tMouseCheck As System.Windows.Forms.Timer
    Friend WithEvents cbxShowInRenderer As System.Windows.Forms.CheckBox
    Friend WithEvents ExportUVTemplateAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowStartupModeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator46 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TriangleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PentagonToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HexagonToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator48 As System.Windows.Forms.ToolStripSeparator
End Class
