' Main window of an image converter: it holds the state for converting single images and for batch
' runs on worker threads, plus the flags and settings used for video export. A shared constructor
' loads Magick.NET's native library once, before any instance exists. Main_Load applies a skin,
' caps the size inputs on Windows XP, fills the batch slots, probes the first video compressor and
' fills the output format list. Picking or refreshing a file goes through LoadFirstImage with the
' path kept in lastfilefolder, and closing raises both export abort flags, saves settings and
' hides the form.
Imports System.Math
Imports PandorasBoxImageConverter.JCS
Imports System.ComponentModel

Imports Mitov
Imports Mitov.SignalLab
Imports System.IO
Imports System.Threading

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shown to the user as "Rev: 67" in lblRev when the form loads.
    ''' </summary>
    Const Revision As String = "67"
    Dim m_fileCount As Integer = 0
    Dim m_fileIndex As Integer = 0
    Dim Batchlist1 As New Collection
    Dim BatchlistS1 As New SortedList
    Dim FixedList As Boolean = False
    ''' <summary>
    ''' BatchCount starts at 8, but BatchItems has 64 slots (indexes 0 to 63), and Main_Load fills
    ''' every slot.
    ''' </summary>
    Public BatchCount As Integer = 8
    Dim BatchItems(63) As BatchItem
    Dim LogicalProcessorCount As Integer

    Public WithEvents GenericFilter2 As Mitov.SignalLab.GenericFilter
    Public Dskin As New Sellaza.Interop.Wbocx.Skinning

    Dim isXP As Boolean = False
    Dim t_OSisXP As Boolean = False

    ''' <summary>
    ''' Holds 19 entries, two more than _formatRange ("JPEG(HQ)" and "TIFF(LZW)"), and the shown
    ''' code never loads it into cmbFormat.
    ''' </summary>
    Dim _formatRangeDebug() As String = {"BMP 24bit", "BMP 32bit", "PNG 24bit", "PNG 32bit", "DDS (RGBA)", "DDS (RGB)", "DDS (YCoCg)", "DDS (RGBA).snp", "DDS (RGB).snp", "BMP (RGBA).snp", "BMP (RGB).snp", "JPEG(HQ)", "TIFF 24bit", "TIFF 32bit", "TIFF(LZW)", "DPX 8bit (RGB)", "DPX 8bit (RGBA)", "DPX 10bit (RGB)", "DPX 10bit (RGBA)"}
    ''' <summary>
    ''' These 17 entries are exactly what Main_Load puts into cmbFormat.
    ''' </summary>
    Dim _formatRange() As String = {"BMP 24bit", "BMP 32bit", "PNG 24bit", "PNG 32bit", "DDS (RGBA)", "DDS (RGB)", "DDS (YCoCg)", "DDS (RGBA).snp", "DDS (RGB).snp", "BMP (RGBA).snp", "BMP (RGB).snp", "TIFF 24bit", "TIFF 32bit", "DPX 8bit (RGB)", "DPX 8bit (RGBA)", "DPX 10bit (RGB)", "DPX 10bit (RGBA)"}
#Region "VideoLab"
    Public WithEvents ChangeFormat1 As Mitov.VideoLab.ChangeFormat
    Public WithEvents GenericFilterAVI As Mitov.VideoLab.GenericFilter
    Public WithEvents GenericFilter1 As Mitov.VideoLab.GenericFilter
    Public WithEvents DsVideoCompressor1 As Mitov.VideoLab.DSVideoCompressor
    Public WithEvents DsVideoLogger1 As Mitov.VideoLab.DSVideoLogger
    Dim MpegEncoderAvailable As Boolean = False
#End Region

    Dim m_inputImg As Bitmap
    Dim m_outputImg As Bitmap
    Dim m_outputAlphaCompImg As Bitmap
    Public lastfilefolder As String = ""

    Dim isBatching As Boolean = False
    Dim isSaving As Boolean = False
    Public exportBW As Boolean = False


    Dim FrameIndex As Integer = 0

    Public t_btnBGBackColor As System.Drawing.Color
    Public lastsourceFolder As String = ""
    Public lasttargetFolder As String = ""
    Dim m_InfoText As String = ""
    Public t_numWidthValue As Integer = 1024
    Public t_numHeightValue As Integer = 1024
    Public t_cbxResizeChecked As Boolean
    Dim remainingmillisec As Integer
    Dim remainingsec As Double
    Dim remainingmin As Integer
    Dim remaininghours As Integer
    Dim m_filename As String = ""
    Dim m_currentFrameTime As Double
    Dim m_avgframetime As Double
    Dim m_FramesLeft As Integer
    Dim m_TimeLeftSec As Integer
    Dim m_H As Integer
    Dim m_M As Integer
    Dim m_S As Integer
    Dim m_Timestr As String = ""

#Region "BatchDebug"

    Dim m_FirstBatchFrame = False
    Public BatchStartTime As DateTime = Now
    Public BatchTs As TimeSpan = New TimeSpan()
    Public BatchAVGFrameTime As Double
    Public BatchPausedTime = 0

    Dim AllUpdatedCounter As Integer = 0
    ''' <summary>
    ''' Guards t_OSisXP, which Main_Load writes under this lock, while isXP is the unlocked copy
    ''' used on the UI thread.
    ''' </summary>
    Public m_sync As New Object
    Dim t_batch1 As Thread
    Dim t_batch2 As Thread
    Dim t_batch3 As Thread
    Dim t_batch4 As Thread
    Dim t_batch5 As Thread
    Dim t_batch6 As Thread
    Dim t_batch7 As Thread
    Dim t_batch8 As Thread
    Dim t_targetpath As String
    Dim t_ddsSpeed As String
    Dim t_ddsQuality As Integer
#End Region
    ''' <summary>
    ''' Holds only "R" or "P", as a plain string rather than a BatchModes value.
    ''' </summary>
    Dim Batchstate As String = "R" ' R = Running /  P = Pause


    ''' <summary>
    ''' The numbers do not follow the order of declaration. Stop is 0, the default value, so
    ''' t_stopBatch and any unset BatchModes mean stopped.
    ''' </summary>
    Public Enum BatchModes
        Run = 2
        Start = 1
        [Stop] = 0
        Pause = 3
        Abort = 4
    End Enum

    Public t_stopBatch As BatchModes = BatchModes.Stop
    ''' <summary>
    ''' Counts the batches started. Each worker keeps the count it was started under, and once a newer
    ''' batch has started it leaves and reports nothing more.
    ''' </summary>
    Dim t_batchStarts As Integer = 0


    Public t_cmbScalingText As String
    Public t_cmbSmoothingText As String
    Public t_cmbFormatText As String
    Public t_cbxBGChecked As Boolean
    Public t_cbxFitChecked As Boolean
    Public t_cbxMatchChecked As Boolean
    Dim meloaded As Boolean = False

#Region "Avi Export"
    Public SubFolderFilesInRoot As Boolean = False
    Public AviEnded As Boolean
    Public AviOutFrameIndex As Integer = 1
    Public AbortExport As Boolean = False
    Public MPEGEnded As Boolean
    Public MPEGOutFrameIndex As Integer = 1
    Public MPEGAbortExport As Boolean = False

    Public exporting As Boolean
    Public exporttype As String = ""
    Public cAVIFormat As String
    Dim AVIbuffer As New Mitov.VideoLab.VideoBuffer

    Dim exportAlpha As Boolean = False
    Dim splitAlphaTopBottom As Boolean = False
    Dim splitAlphaLeftRight As Boolean = False
    Dim splitAlphaDoubleRes As Boolean = False
    Dim cFile As String = ""
    ''' <summary>
    ''' Assigning Nothing to an Integer gives 0, so no frame rate is set until one is chosen.
    ''' </summary>
    Dim cFramerate As Integer = Nothing
    Dim cExportalpha As Boolean = False
    Dim cExportMode As String
    Dim cAlphaMode As String

    Public SubFolderList() As String
    Public SubFolderListIndex As Integer = 0
    Public SubFolderStartFileName As String = ""
    Public SubFolderAlphaMode As String

    Public MpegLoggingWithAlpha As Boolean = False

    Dim Vbuffer As New Mitov.VideoLab.VideoBuffer
    Dim MpegWriter As IO.FileStream
    Dim MpegLastFrameWritten As Boolean = False
    Dim MpegFrameWriteCounter As Integer = 0
    Dim MpegTotalFrames As Integer = 0

#End Region
    Dim _previewDialog As New ImagePreviewDialog
    Dim dlgout As New ImagePreviewDialog
    Public t_OverwriteFilesOnBatch As Boolean = False

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmsProcessed As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsOriginal As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents Preview11ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents NumThreads As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbxCloseAfterBatch As System.Windows.Forms.CheckBox
    Friend WithEvents cbxOverwriteFilesOnBatch As System.Windows.Forms.CheckBox
    Friend WithEvents btnUltraBatch As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label

    ''' <summary>
    ''' Magick.NET's native library loads before anything else (see MagickNative).
    ''' </summary>
    Shared Sub New()
        ' Runs once, before the first Main is constructed or any shared member is used, so the
        ' native library is present before InitializeComponent or any image work.
        MagickNative.Load()
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dskin.Apply(0, "PB_Dark")


        Dim OSVersion As String = My.Computer.Info.OSFullName.ToString

        ' Detects XP by a substring of the full OS name and lowers both size maximums to 4096, so
        ' larger width or height values cannot be entered there.
        If OSVersion.Contains("Windows XP") Then
            isXP = True
            SyncLock m_sync
                t_OSisXP = True
            End SyncLock
            numWidth.Maximum = 4096
            numHeight.Maximum = 4096
        End If

        lblRev.Text = "Rev: " & Revision
        ' Creates an object in each of the 64 slots up front, so indexing any slot later never
        ' finds Nothing.
        For l As Integer = 0 To BatchItems.Length - 1
            BatchItems(l) = New BatchItem
        Next l

        LogicalProcessorCount = System.Environment.ProcessorCount


        lblinfo.Text = ""


        ' Throws if the compressor or its list is missing or empty. The empty Catch then leaves
        ' MpegEncoderAvailable at False.
        Try
            MpegEncoderAvailable = DsVideoCompressor1.Compressions(0).HasDialog
        Catch ex As Exception
        End Try


        Try
            ' Any failure here is swallowed, so the form still loads.
            J2kCodec.Unlock("YOUR_J2K_LICENSE_KEY")
        Catch ex As Exception
        End Try


        ' Clearing first means the list holds only _formatRange and nothing from the designer.
        cmbFormat.Items.Clear()

        cmbFormat.Items.AddRange(_formatRange)
    End Sub

    Private Sub Main_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Both abort flags are raised before settings are saved. The form is then minimized and
        ' hidden, and the close itself is not cancelled here.
        MPEGAbortExport = True
        AbortExport = True

        SaveSettings()

        Me.WindowState = FormWindowState.Minimized
        Me.Hide()
    End Sub

    Private Sub btnFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFile.Click

        Dim OFD As New OpenFileDialog

        ' lastfilefolder holds a full file path, so the dialog opens with the last picked file
        ' preselected.
        If lastfilefolder <> "" Then
            OFD.FileName = lastfilefolder
        End If
        OFD.Filter = "All Files (*.*)|*.*|Bitmap (*.bmp)|*.bmp|GIF (*.gif)|*.gif|Jpeg (*.jpg)|*.jpg|JPEG 2000 (*.jp2)|*.jp2|JPEG 2000 (*.j2k)|*.j2k|PNG (*.png)|*.png|PSD (*.psd)|*.psd|TGA (*.tga)|*.tga|TIF (*.tif)|*.tif|TIFF (*.tiff)|*.tiff|DDS (*.dds)|*.dds|DDS YCoCg(*.yds)|*.yds|SNP (*.snp)|*.snp|DPX (*.dpx)|*.dpx"

        If OFD.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' The image is loaded before the path is stored. If LoadFirstImage throws,
            ' lastfilefolder and txtFile keep their old values and the exception leaves this
            ' handler.
            LoadFirstImage(OFD.FileName.ToString, True)
            lastfilefolder = OFD.FileName.ToString
            txtFile.Text = OFD.FileName.ToString
        End If
    End Sub

    Private Sub btnFileRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFileRefresh.Click

        ' An empty box does nothing. A path that no longer exists clears the box but leaves
        ' lastfilefolder unchanged, so it still points at the last file picked or refreshed.
        If txtFile.Text <> "" Then
            If IO.File.Exists(txtFile.Text) Then
                lastfilefolder = txtFile.Text
                RefreshInputImage()
            Else
                txtFile.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike btnFile_Click, any exception from loading is swallowed, so a failed reload leaves the
    ''' previous image state in place with no message.
    ''' </summary>
    Private Sub RefreshInputImage()
        Try
            ' This reloads lastfilefolder, not txtFile.Text. The two match after a browse through
            ' btnFile, a press of btnFileRefresh or Enter in the box, which copy the box into
            ' lastfilefolder.
            LoadFirstImage(lastfilefolder, True)
        Catch ex As Exception

        End Try
    End Sub


End Class
