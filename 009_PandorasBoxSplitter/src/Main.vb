' Declares the state of the main Windows Forms window as fields: source and export folders, an
' image-sequence file list with start and end indexes, eight worker-thread slots with a shared
' stop flag, view zoom and pan values, mouse-drag bookkeeping, export flags, and the menu,
' toolbar, timer and video components. Each field without an initializer starts at its type's
' default (0, False or Nothing).
Imports Mitov.SignalLab
Imports Mitov.VideoLab
Imports System
Imports System.Drawing
Imports System.IO
Imports System.Drawing.Imaging
Imports System.ComponentModel

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

Imports Sellaza.Tools
Imports Sellaza.ImageProcessing

Imports Mitov.TimingLab


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The reader and writer are kept as fields, so a stream opened here stays open until something
    ''' closes it.
    ''' </summary>
    Dim loadfile As StreamReader
    Dim savefile As StreamWriter
    ''' <summary>
    ''' Stays Nothing until an array is assigned, so indexing it before then throws.
    ''' </summary>
    Dim ImgSeqFileInfos() As System.IO.FileInfo



    Dim m_TargetOutputFolder As String

    Dim m_SourceImgSeqFolder As String

    ''' <summary>
    ''' StartImageIndex and EndImageIndex are Public, so code outside this class can also set the
    ''' range.
    ''' </summary>
    Public StartImageIndex As Integer

    Public EndImageIndex As Integer

    ''' <summary>
    ''' A single flag for all eight thread slots below.
    ''' </summary>
    Dim t_stopBatch As Boolean


    ''' <summary>
    ''' Eight separately named slots rather than an array, so adding a ninth worker means a new
    ''' field.
    ''' </summary>
    Dim t_batch1 As System.Threading.Thread
    Dim t_batch2 As System.Threading.Thread
    Dim t_batch3 As System.Threading.Thread
    Dim t_batch4 As System.Threading.Thread
    Dim t_batch5 As System.Threading.Thread
    Dim t_batch6 As System.Threading.Thread
    Dim t_batch7 As System.Threading.Thread
    Dim t_batch8 As System.Threading.Thread




    Dim ImageCounterString As String

    Public MPEGEnded As Boolean

    Public exporting As Boolean

    Dim MpegWriter As FileStream


    ''' <summary>
    ''' The only field here given an initial value, set when the form is constructed.
    ''' </summary>
    Public RevisionString As String = "Rev 41"


    Private LogicalProcessorCount As Integer

    Public curMove As Cursor
    Public curDrag As Cursor

    Public VFps As String
    Public VFrames As String
    Public VCodec As String


    Public InputMode As InputModes
    Public OutputMode As OutputModes


    Private SourceImg As Bitmap
    Private SourceImgWidth As Integer
    Private SourceImgHeight As Integer
    Private SourceLoc As Point
    Private SourceSize As Size



    Public ScreenSize As Size

    ''' <summary>
    ''' Zoomfactor starts at 0, not 1, until something assigns it.
    ''' </summary>
    Public Zoomfactor As Double
    Public Xoffset As Integer
    Public Yoffset As Integer
    Private ShowWrapZone As Boolean

    Private DoNotDrawImage As Boolean


    ''' <summary>
    ''' mousestart and mouseinuse record a drag in progress, and tempoffsetx and tempoffsety hold
    ''' offsets for it apart from Xoffset and Yoffset.
    ''' </summary>
    Private mousestart As Point
    Private mouseinuse As Boolean
    Private tempoffsetx As Integer
    Private tempoffsety As Integer


    ' Used for every caption change and returning to 'Current' display
    Private InputSizeString As String

    ' Whether the InputSizeString is being displayed
    Private InputSizeVisible As Boolean

    'filepath for exporting images
    Dim Targetpath As String


    ''' <summary>
    ''' ExportingToImage and ExportingToVideo are two independent Booleans, so both can be True at
    ''' once.
    ''' </summary>
    Dim ExportingToImage As Boolean

    Dim ExportingToVideo As Boolean

    Dim ExportIndex As Integer


    Dim ExportPath As String


    ''' <summary>
    ''' Typed Object, so any member call on it is late-bound and a missing member fails only when
    ''' that line runs.
    ''' </summary>
    Dim VideoReader As Object

    Dim VideoLoaded As Boolean

    Dim ImgSeqIndex As Integer

    Dim curindex As Integer

    Dim PausePlayback As Boolean


    Dim t_cmbFormatText As String

    Dim CreateSize As Size

    Dim UIFrozen As Boolean

    Dim CancelExport As Boolean

    Dim overrideMpegSize As Boolean

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods with a Handles clause on these controls attach automatically;
    ''' assigning a new object to one of these fields moves those handlers to it.
    ''' </summary>
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AlignOutputsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AlignOutputsForPanoramaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AlignOutputsToFitScreenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AlignOutputsWithOverlapToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AlignOutputCounttofitScreenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AlignOutputsCountToFitScreenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ClearAllOutputsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadStillImageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AlignPanorama360OutputToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AlignOutputsToPanorama360ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DsVideoCompressor1 As Mitov.VideoLab.DSVideoCompressor
    ''' <summary>
    ''' Both imported namespaces define a GenericFilter, so each field names its namespace in full
    ''' to avoid an ambiguous type.
    ''' </summary>
    Friend WithEvents GenericFilter1 As Mitov.VideoLab.GenericFilter
    Friend WithEvents GenericFilter2 As Mitov.SignalLab.GenericFilter
    Friend WithEvents ExportImageSequenceToMpegToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, unlike the worker threads above.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents OverrideMpegSizeLimitsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExportImageSequenceMultiBatchModeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadSettingsAndContentToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ResizeToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblWidthToolStripLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents RszWidthToolStripTextBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents lblHeightToolStripLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents RszHeightToolStripTextBox As System.Windows.Forms.ToolStripTextBox

    ''' <summary>
    ''' Name used as it stands; it is a separate field from m_TargetOutputFolder.
    ''' </summary>
    Dim m_TrargetOutputFolderVideo As String
    Dim AVIBuffer As VideoBuffer
    Dim AVI2Buffer As VideoBuffer

End Class
