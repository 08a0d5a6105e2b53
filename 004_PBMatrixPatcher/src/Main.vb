Imports System.Windows.Forms
Imports System.ComponentModel
Imports Sellaza.PB
Imports System.Xml.Serialization
Imports Sellaza.XMLtools

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Fields"
    ''' <summary>
    ''' Point is a structure, so assigning it copies the value, and changing the copy does not
    ''' change this field.
    ''' </summary>
    Public CopySourceLocation As Point
    ''' <summary>
    ''' Like CopySourceLocation, this Point reads (0, 0) until it is assigned, and it is public, so
    ''' code outside this class can overwrite it directly.
    ''' </summary>
    Public CopyTargetLocation As Point
    ''' <summary>
    ''' Private, so only this class, including any of its other partial declarations, can set it;
    ''' until then it reads False.
    ''' </summary>
    Private m_MouseInUse As Boolean
    ''' <summary>
    ''' Until they are assigned, the Integer fields below read 0, the Boolean fields read False and
    ''' the String fields are Nothing.
    ''' </summary>
    Public m_DMXAddress As Integer
    Public m_DMXSubnet As Integer
    Public m_DMXUniverse As Integer
    Public m_DMXOffset As Integer
    ''' <summary>
    ''' Cursor is a class, so each of these six cursor fields is Nothing until a Cursor object is
    ''' assigned to it.
    ''' </summary>
    Public curMove As Cursor
    Public curRotate As Cursor
    Public curScale As Cursor
    Public curDrag As Cursor
    Public curZoom As Cursor
    Public curPatch As Cursor
    Public LastInputMode As Inputmodes
    ''' <summary>
    ''' This array is declared without bounds, so it is Nothing until it is assigned. Reading its
    ''' Length or an element before then throws NullReferenceException.
    ''' </summary>
    Public NetworkAdapterList() As String
    ''' <summary>
    ''' ImageAttributes is a class, so this field is Nothing until it is assigned, and any use of it
    ''' before then throws.
    ''' </summary>
    Private m_ImgAttr As Imaging.ImageAttributes
    ''' <summary>
    ''' These two Points both start at (0, 0), so a difference taken between them before either is
    ''' set comes out as zero on both axes.
    ''' </summary>
    Private mousedeltastart As Point
    Private mousedelta As Point
    Private multiselect As Boolean
    Private lastXpos As Integer
    Private lastYpos As Integer
    Public showBG As Boolean
    ''' <summary>
    ''' Bitmap is a class, so this stays Nothing until an image is assigned, whatever showBG holds.
    ''' </summary>
    Public BGimage As Bitmap
    ''' <summary>
    ''' PointF is a structure like Point, so it reads (0.0, 0.0) until assigned, and copies of it
    ''' change independently of this field.
    ''' </summary>
    Private ViewOffsetStart As PointF
    Private CenterRotateGroupPT As PointF

#End Region

#Region "Designer Code"
    ''' <summary>
    ''' Declared without New, so this container is Nothing until it is assigned.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Because these controls are declared WithEvents, assigning a new object to one of them
    ''' detaches its Handles-clause handlers from the old object and attaches them to the new one.
    ''' </summary>
    Friend WithEvents SelectFixtureToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectFixtureToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' RadioButtons that share a parent container and keep AutoCheck on uncheck one another, so at
    ''' most one of these three stays checked.
    ''' </summary>
    Friend WithEvents rbAngle As System.Windows.Forms.RadioButton
    Friend WithEvents rbID As System.Windows.Forms.RadioButton
    Friend WithEvents rbSize As System.Windows.Forms.RadioButton
    Friend WithEvents cbxtransparentFixtures As System.Windows.Forms.CheckBox
    Friend WithEvents ClearBackgroundImageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InitializePatchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveMapAsImageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AlignVerticalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AlignHorizontalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AlignLeftToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AlignRightToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AlignTopToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AlignBottomToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents HideSelectionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UnHideAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' TextBox.Text is a String, so using this port as a number needs a conversion, which fails on
    ''' empty or non-numeric text.
    ''' </summary>
    Friend WithEvents txtKiNetHWPort As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents HighQualityRenderingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbxKiSync As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' ComboBox.SelectedIndex is -1 while no item is selected, so an index read from this box must
    ''' be checked before it is used.
    ''' </summary>
    Friend WithEvents cmbDMXProtocol As System.Windows.Forms.ComboBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents ExportMapLightsReMapFXToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportMapVideoTilesReMapFXToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents KiNetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EnableKiNetSyncForSelectionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DisableKiNetSyncForSelectionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ManageSyncAddressByAdapterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator18 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ConvertCSVToReMapFXToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' CheckBox.Checked starts False unless it is set.
    ''' </summary>
    Friend WithEvents cbxSizeLink As System.Windows.Forms.CheckBox
    Friend WithEvents txtSizeH As System.Windows.Forms.TextBox
#End Region

End Class
