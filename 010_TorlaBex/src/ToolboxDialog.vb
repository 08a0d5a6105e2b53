' Declares part of a Windows Forms dialog class. It holds designer-style control fields (menu
' items, separators, buttons, combo boxes, a check box, a label and a timer) plus a visibility
' flag and three private Double values. Declaring the controls WithEvents lets methods of this
' class handle their events through Handles clauses.
Imports MathLib.Vector3D
Imports MathLib.Vector2D
Imports System.Drawing.Imaging
Imports Emgu.CV.CvEnum
Imports Elvozo.Reader3ds

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ToolboxDialog
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Friend gives code in the same assembly direct access to these controls. WithEvents fields
    ''' rebind their Handles handlers each time the field is reassigned.
    ''' </summary>
    Friend WithEvents ToolStripSeparator47 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolboxSeeThruModeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ThirdOutputToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnLensCorrection As System.Windows.Forms.Button
    Friend WithEvents SaveScreenshotToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Friend WithEvents cmbAltShiftSel As System.Windows.Forms.ComboBox
    Friend WithEvents ToolStripSeparator49 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FlipMeshXToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FlipMeshYToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tAddMarkerHighlight As System.Windows.Forms.Timer
    Friend WithEvents CustomOutputToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LastProjectsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CustomSplitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnCameraTexture As System.Windows.Forms.Button
    Friend WithEvents cbx3dPLFlags As System.Windows.Forms.CheckBox
    Friend WithEvents cmbCalMode As System.Windows.Forms.ComboBox
    Friend WithEvents ToolStripSeparator50 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CreateLensCalibrationMeshToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' A class-level Dim is Private, and it starts as False.
    ''' </summary>
    Dim toolboxshown As Boolean

    ''' <summary>
    ''' These three Doubles are separate fields that start at 0.0 until assigned.
    ''' </summary>
    Private TempMarkerX As Double
    Private TempMarkerY As Double
    Private TempMarkerZ As Double

    '=============================================================
    'Lens Distortion
    '=============================================================

    '=============================================================
    '=============================================================


End Class
